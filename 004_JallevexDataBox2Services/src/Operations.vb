' Wraps calls to the data box web services in shared functions. Each takes a Connector, calls one
' service port obtained from it, and turns a status code other than "0000", or a thrown exception,
' into an error. Most methods return errors through a ByRef fEx argument and return Nothing, an
' empty value or a partial result. The two message-list methods instead report each page and the
' final outcome to an IListOfMessagesPartialResult handler. Sending a big message uploads each
' attachment, builds the file list from the upload replies, then creates the message; downloading
' fetches the message, its signature and each attachment and maps them into an IncomingMessage.
' Many methods first set process-wide ServicePointManager options, and the proxy setup replaces
' WebRequest.DefaultWebProxy for the whole process.
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports System.Text
Imports Jallevex.DataBox2.Services.ISDSServices
Imports Jallevex.DataBox2.Services.ISDSServices.WSDB_Search
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Info
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations

''' <summary>
''' Holds no fields, so each call gets its state from the Connector passed in. Every member is
''' Shared except FillAttachmentsIntoMessageFromBigMessage, which needs an instance.
''' </summary>
Public Class Operations

#Region "Všeobecné metody"

    ''' <summary>
    ''' Funkce vrátí seznam odeslaných zpráv (získaný postupně), který odpovídá zadaným kritériím.
    ''' </summary>
    ''' <param name="ci">Connection settings.</param>
    ''' <param name="doPartial">Průběžné zpracování stažených částí.</param>
    ''' <param name="fromDate">Čas</param>
    ''' <param name="toDate">Čas</param>
    ''' <returns>Metoda vrací <see cref="tRecord">položky zajímavých údajů o odeslaných zprávách</see>.</returns>
    Public Shared Function Info_GetListOfSentMessages(ci As Connector, doPartial As IListOfMessagesPartialResult, fromDate As Date?, toDate As Date?) As List(Of tRecord)
        ' res stays Nothing when a handler is given, because every page then goes to the handler
        ' and is not collected, so the caller gets Nothing back in that mode.
        Dim res As List(Of tRecord) = Nothing

        ' offset is the position of the first record requested, starting at 1. Each round moves it
        ' on by the page size, so pages start at 1, 1001, 2001 and so on.
        Dim offset As Integer = 1
        Dim again As Boolean = False
        ' Assigning Nothing to a value type gives its default, so isStopCommand starts False and
        ' countSum starts at 0.
        Dim isStopCommand As Boolean = Nothing
        Dim countSum As Integer = Nothing
        Dim failure As Exception = Nothing
        Dim lsi As New tListOfSentInput
        ' The page size is sent as text. The 1000 here must match the step added to offset and the
        ' 999 threshold in the test for again, or pages would overlap or paging would stop early.
        lsi.dmLimit = (1000).ToString
        If doPartial Is Nothing Then
            res = New List(Of tRecord)
        End If

        Do
            lsi.dmOffset = offset.ToString
            ' Only the date part of fromDate is kept, so the range starts at midnight of that day.
            If fromDate.HasValue Then lsi.dmFromTime = fromDate.Value.Date
            ' Any time on the toDate day becomes 23:59:59 of that day: Date drops the time,
            ' AddDays(1) moves to the next midnight and AddSeconds(-1) steps back one second, so
            ' the whole last day is included.
            If toDate.HasValue Then lsi.dmToTime = toDate.Value.Date.AddDays(1).AddSeconds(-1)
            Try
                ' Any exception from the call or from reading the reply lands in the Catch below
                ' and ends paging.
                Dim v As tListOfMessOutput = ci.CallWSInfo(False).GetListOfSentMessages(lsi)
                ' The server's code and message go into the ISDSException. Exit Do leaves the loop
                ' at once and skips the offset step, and the handler is still told state 3 below.
                If v.dmStatus.dmStatusCode <> "0000" Then
                    failure = New ISDSException(v.dmStatus.dmStatusCode, v.dmStatus.dmStatusMessage)
                    Exit Do
                End If

                ' again is True only when the page came back full. For 2500 matching records the
                ' pages hold 1000, 1000 and 500, and 500 is not above 999, so the loop ends after
                ' three calls. A total that is an exact multiple of 1000 costs one more call that
                ' returns no further records.
                again = v IsNot Nothing AndAlso v.dmRecords IsNot Nothing AndAlso v.dmRecords.dmRecord IsNot Nothing AndAlso v.dmRecords.dmRecord.Length > 999
                If doPartial IsNot Nothing Then
                    ' A page whose record array is missing is not passed to PartDownloaded, and
                    ' countSum stays as it was.
                    If v IsNot Nothing AndAlso v.dmRecords IsNot Nothing AndAlso v.dmRecords.dmRecord IsNot Nothing Then
                        ' countSum is the running total across all pages so far, not the size of this
                        ' page.
                        countSum += v.dmRecords.dmRecord.Length
                        ' PartDownloaded receives the whole reply v, status and records alike,
                        ' together with the data box ID from the Connector.
                        doPartial.PartDownloaded(ci.DataBoxId, v, countSum, isStopCommand)
                    End If
                Else
                    ' Without a handler each page's records are appended in the order the server
                    ' sent them, so the list grows by up to 1000 per call.
                    If v.dmRecords.dmRecord IsNot Nothing Then
                        res.AddRange(v.dmRecords.dmRecord)
                    End If
                End If
            Catch ex As Exception
                ' Catching here keeps the exception from escaping, so the handler can still
                ' receive DownloadComplete with the error.
                failure = ex
            End Try

            If failure IsNot Nothing Then Exit Do
            ' isStopCommand is read after PartDownloaded has returned. When it is True, no further pages
            ' are requested.
            If isStopCommand Then Exit Do

            ' The step must equal dmLimit so that the next page starts right after the last record
            ' of this one.
            offset += 1000
        Loop While again

        ' The handler is always told how paging ended, including after an error. The completion
        ' codes are: 2 means stopped through isStopCommand, 3 means an error (passed in failure), and 1
        ' means every page was read. isStopCommand wins if both are set.
        If doPartial IsNot Nothing Then
            Dim state As Integer = Nothing
            If isStopCommand Then
                state = 2
            ElseIf failure IsNot Nothing Then
                state = 3
            Else
                state = 1
            End If
            ' The countSum passed here is the same total given to the last PartDownloaded, so the
            ' handler can check the final count against what it received.
            doPartial.DownloadComplete(ci.DataBoxId, countSum, state, failure)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Funkce vrátí seznam přijatých zpráv (získaný postupně), který odpovídá zadaným kritériím.
    ''' </summary>
    ''' <param name="ci">Připojení k datové schránce.</param>
    ''' <param name="doPartial">Průběžné zpracování stažených částí.</param>
    ''' <param name="fromDate">Čas</param>
    ''' <param name="toDate">Čas</param>
    ''' <param name="organizationUnitNumber">Číslo organizační jednotky</param>
    ''' <param name="messageStatus">Vyhledávaný smysluplný status zprávy.</param>
    ''' <returns>Metoda vrací <see cref="tRecord">položky zajímavých údajů o přijatých zprávách</see>.</returns>
    Public Shared Function Info_GetListOfReceivedMessages(ci As Connector,
                                                          doPartial As IListOfMessagesPartialResult,
                                                          fromDate As Date?,
                                                          toDate As Date?,
                                                          organizationUnitNumber As String,
                                                          messageStatus As String) As List(Of tRecord)
        Dim res As List(Of tRecord) = Nothing

        Dim offset As Integer = 1
        Dim again As Boolean = False
        Dim isStopCommand As Boolean = Nothing
        Dim countSum As Integer = Nothing
        Dim failure As Exception = Nothing
        Dim lsi As New tListOfFReceivedInput
        lsi.dmLimit = (1000).ToString
        ' Without a handler, records are collected into res and nothing is reported. With a
        ' handler, Nothing is returned and the handler gets everything.
        If doPartial Is Nothing Then
            res = New List(Of tRecord)
        End If
        Do
            lsi.dmOffset = offset.ToString
            If fromDate.HasValue Then lsi.dmFromTime = fromDate.Value.Date
            If toDate.HasValue Then lsi.dmToTime = toDate.Value.Date.AddDays(1).AddSeconds(-1)
            ' organizationUnitNumber and messageStatus are sent as given. They stay the same on
            ' every page, so consecutive offsets walk through one consistent filtered list.
            lsi.dmRecipientOrgUnitNum = organizationUnitNumber
            lsi.dmStatusFilter = messageStatus
            Try
                Dim v As tListOfMessOutput = ci.CallWSInfo(False).GetListOfReceivedMessages(lsi)

                If v.dmStatus.dmStatusCode <> "0000" Then
                    failure = New ISDSException(v.dmStatus.dmStatusCode, v.dmStatus.dmStatusMessage)
                    Exit Do
                End If

                ' The page-full test, dmLimit and the step added to offset must stay in agreement,
                ' as in the sent-messages loop.
                again = v IsNot Nothing AndAlso v.dmRecords IsNot Nothing AndAlso v.dmRecords.dmRecord IsNot Nothing AndAlso v.dmRecords.dmRecord.Length > 999
                If doPartial IsNot Nothing Then
                    If v IsNot Nothing AndAlso v.dmRecords IsNot Nothing AndAlso v.dmRecords.dmRecord IsNot Nothing Then
                        countSum += v.dmRecords.dmRecord.Length
                        doPartial.PartDownloaded(ci.DataBoxId, v, countSum, isStopCommand)
                    End If
                Else
                    If v.dmRecords.dmRecord IsNot Nothing Then
                        res.AddRange(v.dmRecords.dmRecord)
                    End If
                End If
            Catch ex As Exception
                failure = ex
            End Try
            If failure IsNot Nothing Then Exit Do
            If isStopCommand Then Exit Do

            offset += 1000
        Loop While again

        ' Completion codes match Info_GetListOfSentMessages: 2 means stopped through isStopCommand, 3
        ' means an error, passed in failure, and 1 means finished.
        If doPartial IsNot Nothing Then
            Dim state As Integer = Nothing
            If isStopCommand Then
                state = 2
            ElseIf failure IsNot Nothing Then
                state = 3
            Else
                state = 1
            End If
            doPartial.DownloadComplete(ci.DataBoxId, countSum, state, failure)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Dotazování na stav zpráv, jejichž stav se pro danou schránku změnil v časovém intervalu od do.
    ''' </summary>
    ''' <param name="ci">Připojení k datové schránce.</param>
    ''' <param name="fromDate">Čas</param>
    ''' <param name="toDate">Čas</param>
    Public Shared Function Info_GetMessageStateChanges(ci As Connector, fromDate As Date?, toDate As Date?, ByRef fEx As Exception) As List(Of tStateChangesRecord)
        ' res is created at once, so the caller always gets a list: empty on error or when no
        ' records come back.
        Dim res As New List(Of tStateChangesRecord)

        Dim input As New tGetStateChangesInput
        ' Unlike the list methods, these bounds are passed through unchanged, keeping their time
        ' of day, and stay Nothing when absent.
        input.dmFromTime = fromDate
        input.dmToTime = toDate
        ' fEx is cleared first, so fEx being Nothing on return means the call completed with
        ' status "0000".
        fEx = Nothing
        Try
            Dim v As tGetStateChangesOutput = ci.CallWSInfo(False).GetMessageStateChanges(input)
            ' A status other than "0000" leaves res empty even if records came back in the reply.
            If v.dmStatus.dmStatusCode <> "0000" Then
                fEx = New ISDSException(v.dmStatus.dmStatusCode, v.dmStatus.dmStatusMessage)
            Else
                If v.dmRecords IsNot Nothing AndAlso v.dmRecords.dmRecord IsNot Nothing Then
                    res.AddRange(v.dmRecords.dmRecord)
                End If
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Metoda vrací informace o dodání zprávy do schránky adresáta. Zprávu může volat
    ''' odesílatel dodané zprávy, nebo jejich příjemce. Jiné osoby mají volání
    ''' zakázáno.   Funkce je implementována v dvou variantách. Varianta bez elektronického
    ''' podpisu a s podepsaným ISDS dokumentem tDeliveryMessageOutput. Varianta
    ''' s elektronickým podpisem a s podepsaným ISDS dokumentem tDmSignDelivMess.
    ''' Obě varianty porovnávají hash uložených příloh s originálním hashem
    ''' uloženým v obálce zprávy.
    ''' </summary>
    Public Shared Function Info_GetDeliveryInfo(ci As Connector, msgId As String, signed As Boolean, ByRef fEx As Exception) As DeliveryInfo
        Dim gdi As New WSDM_Info.tIDMessInput
        Dim didm As tDeliveryMessageOutput
        Dim didms As tSignDelivMessOutput
        ' res stays Nothing unless a reply arrived. It can be returned together with a set fEx,
        ' because a bad status does not stop the result from being built.
        Dim res As DeliveryInfo = Nothing

        gdi.dmID = msgId

        fEx = Nothing

        Try
            ' The signed variant builds the result from the signed document, and only when
            ' dmSignature is present. A reply without it returns Nothing, and fEx is set only if
            ' the status also failed.
            If signed = True Then
                didms = ci.CallWSInfo(False).GetSignedDeliveryInfo(gdi)
                If didms IsNot Nothing Then
                    If didms.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(didms.dmStatus.dmStatusCode, didms.dmStatus.dmStatusMessage)
                    If didms.dmSignature IsNot Nothing Then
                        res = DeliveryInfo.CreateFromSignedMessageOutput(didms)
                    End If
                Else
                    ' "9999" is the code given to errors detected here rather than reported by the
                    ' server; the other wrappers use the same code and wording.
                    fEx = New ISDSException("9999", "Result is null")
                End If
            Else
                didm = ci.CallWSInfo(False).GetDeliveryInfo(gdi)
                If didm IsNot Nothing Then
                    If didm.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(didm.dmStatus.dmStatusCode, didm.dmStatus.dmStatusMessage)
                    ' The unsigned variant always builds a DeliveryInfo from the reply, whatever
                    ' its status code.
                    res = DeliveryInfo.CreateFromDeliveryMessageOutput(didm)
                Else
                    fEx = New ISDSException("9999", "Result is null")
                End If
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Metoda nastaví stav odeslané zprávy jako přečtenou.
    ''' </summary>
    Public Shared Function Info_SetMessageAsReceived(ci As Connector, msgId As String, isCommercial As Boolean, ByRef fEx As Exception) As WSDM_Info.tStatus
        Dim mri As New WSDM_Info.tIDMessInput
        Dim mro As tMarkMessOutput
        ' Both the returned status and fEx need checking. A reply whose code is not "0000" still
        ' comes back as res with fEx left Nothing, so the caller must read dmStatusCode itself.
        Dim res As WSDM_Info.tStatus = Nothing

        mri.dmID = msgId
        fEx = Nothing

        Try
            ' The server operation used is MarkMessageAsDownloaded, and msgId is the only input
            ' sent.
            mro = ci.CallWSInfo(False).MarkMessageAsDownloaded(mri)
            If mro IsNot Nothing Then
                res = mro.dmStatus
                If res Is Nothing Then
                    fEx = New ISDSException("9999", "MarkMessageAsDownloaded status is null")
                End If
            Else
                fEx = New ISDSException("9999", "MarkMessageAsDownloaded result is null")
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

#End Region 'Všeobecné metody

#Region "Stažení zpráv a vytvoření zprávy"

    ''' <summary>
    ''' Returns the signed sent message as the raw bytes of dmSignature, or Nothing. fEx is not
    ''' cleared here, so the caller should pass Nothing in to tell success apart from an earlier
    ''' error.
    ''' </summary>
    Shared Function Operations_SignedSentMessageDownload(ci As Connector, msgId As String, ByRef fEx As Exception) As Byte()
        Dim mdi As New WSDM_Operations.tIDMessInput
        Dim mdo As WSDM_Operations.tSignedMessDownOutput
        Dim res As Byte() = Nothing

        mdi.dmID = msgId

        Try
            ' Both settings are process-wide. Every later connection in the process uses TLS 1.2,
            ' and request bodies are sent without waiting for an HTTP 100 Continue reply. Setting
            ' them before each call puts them in force for this request whatever other code set
            ' before.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            mdo = ci.CallWSOperations(False).SignedSentMessageDownload(mdi)
            If mdo IsNot Nothing Then
                ' A bad status is recorded, but the signature bytes, if present, are still
                ' returned with it.
                If mdo.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(mdo.dmStatus.dmStatusCode, mdo.dmStatus.dmStatusMessage)
                If mdo.dmSignature IsNot Nothing Then
                    res = mdo.dmSignature
                End If
            Else
                fEx = New ISDSException("9999", "Result is null")
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    Shared Function Operations_SignedMessageDownload(ci As Connector, msgId As String, ByRef fEx As Exception) As IncomingMessage
        Dim mdi As New WSDM_Operations.tIDMessInput
        Dim mdo As WSDM_Operations.tSignedMessDownOutput
        Dim res As IncomingMessage = Nothing

        mdi.dmID = msgId

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            mdo = ci.CallWSOperations(False).SignedMessageDownload(mdi)
            If mdo IsNot Nothing Then
                If mdo.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(mdo.dmStatus.dmStatusCode, mdo.dmStatus.dmStatusMessage)
                ' The conversion runs even when the status is not "0000", and its result is
                ' returned alongside fEx. The status object is passed along so the IncomingMessage
                ' can carry it.
                res = IncomingMessage.GetIncomingMessageFromSignature(mdo.dmSignature, mdo.dmStatus)
            Else
                fEx = New ISDSException("9999", "Result is null")
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Returns the unsigned message structure exactly as the service sent it, with any error in
    ''' fEx. As in the other download wrappers, fEx is not cleared on entry.
    ''' </summary>
    Shared Function Operations_MessageDownload(ci As Connector, msgId As String, ByRef fEx As Exception) As WSDM_Operations.tReturnedMessage
        Dim mdi As New WSDM_Operations.tIDMessInput
        Dim mdo As WSDM_Operations.tMessDownOutput
        Dim res As WSDM_Operations.tReturnedMessage = Nothing

        mdi.dmID = msgId

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            mdo = ci.CallWSOperations(False).MessageDownload(mdi)
            If mdo IsNot Nothing Then
                If mdo.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(mdo.dmStatus.dmStatusCode, mdo.dmStatus.dmStatusMessage)
                res = mdo.dmReturnedMessage
            Else
                fEx = New ISDSException("9999", "Result is null")
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    Shared Function Operations_CreateMessage(ci As Connector, input As WSDM_Operations.tMessageCreateInput, ByRef fEx As Exception) As String
        Dim mdo As WSDM_Operations.tMessageCreateOutput
        Dim res As String = Nothing

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            mdo = ci.CallWSOperations(False).CreateMessage(input)
            If mdo IsNot Nothing Then
                If mdo.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(mdo.dmStatus.dmStatusCode, mdo.dmStatus.dmStatusMessage)
                ' res is the message ID from the reply. It is taken even when the status is not
                ' "0000", so a caller should check fEx before using it.
                res = mdo.dmID
            Else
                fEx = New ISDSException("9999", "Result is null")
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Sends a message through the big-message service: each file is uploaded first, then the
    ''' message is created with references to those uploads. Returns the new message ID, or
    ''' String.Empty with fEx set. fEx is tested after every upload without being cleared, so
    ''' callers must pass it in as Nothing.
    ''' </summary>
    Public Shared Function Operations_VODZ_CreateBigMessage(ci As Connector, input As WSDM_Operations.tMessageCreateInput,
                                                            ByRef fEx As Exception) As String
        Try
            ' The envelope is copied field by field from the ordinary create input into the
            ' big-message envelope type. The Specified flags tell the serializer whether to emit
            ' each nullable value, so two of them follow HasValue and dmOVMSpecified is copied as
            ' is.
            Dim envelope As New Jallevex.DataBox2.Services.ISDSServices.WSDM_VoDZ.tBigMessEnvelope With
                {.dbIDRecipient = input.dmEnvelope.dbIDRecipient,
                .dmAllowSubstDelivery = input.dmEnvelope.dmAllowSubstDelivery,
                .dmAnnotation = input.dmEnvelope.dmAnnotation,
                .dmAllowSubstDeliverySpecified = input.dmEnvelope.dmAllowSubstDelivery.HasValue,
                .dmLegalTitleLaw = input.dmEnvelope.dmLegalTitleLaw,
                .dmLegalTitlePar = input.dmEnvelope.dmLegalTitlePar,
                .dmLegalTitlePoint = input.dmEnvelope.dmLegalTitlePoint,
                .dmLegalTitleSect = input.dmEnvelope.dmLegalTitleSect,
                .dmLegalTitleYear = input.dmEnvelope.dmLegalTitleYear,
                .dmOVM = input.dmEnvelope.dmOVM,
                .dmOVMSpecified = input.dmEnvelope.dmOVMSpecified,
                .dmPersonalDelivery = input.dmEnvelope.dmPersonalDelivery,
                .dmPersonalDeliverySpecified = input.dmEnvelope.dmPersonalDelivery.HasValue,
                .dmRecipientIdent = input.dmEnvelope.dmRecipientIdent,
                .dmRecipientOrgUnit = input.dmEnvelope.dmRecipientOrgUnit,
                .dmRecipientOrgUnitNum = input.dmEnvelope.dmRecipientOrgUnitNum,
                .dmRecipientRefNumber = input.dmEnvelope.dmRecipientRefNumber,
                .dmSenderIdent = input.dmEnvelope.dmSenderIdent,
                .dmSenderOrgUnit = input.dmEnvelope.dmSenderOrgUnit,
                .dmSenderOrgUnitNum = input.dmEnvelope.dmSenderOrgUnitNum,
                .dmSenderRefNumber = input.dmEnvelope.dmSenderRefNumber,
                .dmToHands = input.dmEnvelope.dmToHands,
                .dmType = input.dmEnvelope.dmType}

            ' dmPublishOwnID is sent only when the input has one, wrapped with IdLevel fixed at
            ' "0".
            If input.dmEnvelope.dmPublishOwnID IsNot Nothing Then
                envelope.dmPublishOwnID = New ISDSServices.WSDM_VoDZ.tBigMessEnvelopeDmPublishOwnID With
                {.Value = input.dmEnvelope.dmPublishOwnID.Value, .IdLevel = "0"}
            End If

            ' Nothing is added to uploadFiles in this method, so the create call carries only
            ' external file references built from the upload replies in uploadedFiles.
            Dim uploadFiles As New List(Of WSDM_VoDZ.UploadAttachmentDmFile)
            Dim uploadedFiles As New List(Of WSDM_VoDZ.UploadAttachmentResponse)

            ' Files are uploaded one at a time in input order, each through its own service call.
            For p As Integer = 0 To input.dmFiles.Length - 1
                Dim f As WSDM_Operations.tFilesArrayDmFile = input.dmFiles(p)
                ' The content held in f.Item is passed on unchanged as the encoded content of the
                ' upload.
                Dim fVoDZ = New Jallevex.DataBox2.Services.ISDSServices.WSDM_VoDZ.UploadAttachmentDmFile With
                {.dmFileDescr = f.dmFileDescr,
                .dmEncodedContent = f.Item, .dmMimeType = f.dmMimeType}

                'Firstly upload attachments one by one
                uploadedFiles.Add(VoDZ_UploadAttachment(ci, fEx, fVoDZ, ci.DataBoxOperationsVODZUri))
                ' The first failed upload ends the whole send. Files uploaded before it are then
                ' referenced by no message.
                If fEx IsNot Nothing Then
                    Return String.Empty
                End If
            Next
            If fEx IsNot Nothing Then
                Return String.Empty
            End If

            'Processing of tBigMessageInputDmFiles
            Dim attachmentsFiles = VoDZ_CreateAttachments(uploadFiles, uploadedFiles)

            ' call the bigMessageCreate method
            Dim bmOutput = VoDZ_CreateBigMessage(ci, fEx, attachmentsFiles, envelope, ci.DataBoxOperationsVODZUri)
            ' VoDZ_CreateBigMessage returns Nothing on every failure and normally has already put
            ' the error in fEx, so fEx is filled here only when it is still empty.
            If bmOutput IsNot Nothing Then
                If bmOutput.dmStatus.dmStatusCode <> "0000" Then fEx = New ISDSException(bmOutput.dmStatus.dmStatusCode, bmOutput.dmStatus.dmStatusMessage)
                ' A reply reaches this point only with status "0000", so the ID returned comes
                ' from a successful create.
                Return bmOutput.dmID
            Else
                If fEx Is Nothing Then
                    fEx = New ISDSException("9999", "Result is null")
                End If
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return String.Empty
    End Function

#End Region

#Region "Vyhledání datové schránky"

    ''' <summary>
    ''' Looks up data boxes by ID alone; every other field of the owner info is left empty in the
    ''' request.
    ''' </summary>
    Shared Function Search_FindDataBox(ci As Connector, recptId As String, ByRef fEx As Exception) As List(Of tDbOwnerInfoExt)
        Dim mdi As New WSDB_Search.tFindDBInput
        Dim mdo As WSDB_Search.tFindDBOuput
        Dim res As List(Of tDbOwnerInfoExt) = Nothing

        mdi.dbOwnerInfo = New WSDB_Search.tDbOwnerInfo
        mdi.dbOwnerInfo.dbID = recptId
        fEx = Nothing

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            mdo = ci.CallWSSearch(False).FindDataBox(mdi)
            If mdo.dbStatus.dbStatusCode <> "0000" Then
                ' This status also carries a reference number, which goes in as the third
                ' ISDSException argument.
                fEx = New ISDSException(mdo.dbStatus.dbStatusCode, mdo.dbStatus.dbStatusMessage, mdo.dbStatus.dbStatusRefNumber)
            End If

            ' Results are gathered even after a bad status, so the caller can get a list and an
            ' error together. res stays Nothing only when an exception is thrown before this line.
            res = New List(Of tDbOwnerInfoExt)
            If mdo.dbResults IsNot Nothing Then
                If mdo.dbResults.dbOwnerInfo IsNot Nothing Then
                    ' A missing or empty result array gives an empty list, not Nothing.
                    If mdo.dbResults.dbOwnerInfo.Length > 0 Then
                        For Each itm In mdo.dbResults.dbOwnerInfo
                            res.Add(itm)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            fEx = ex
        End Try

        Return res
    End Function

#End Region

#Region "Account Inquiry"

    ''' <summary>
    ''' Metoda po svém obsluze vrací informaci
    ''' o tom, kdy vyprší platnost ISDS hesla.
    ''' </summary>
    ''' <returns>Pokud chyba Datum v roce 9999
    ''' jinak skutečné datum expirace.</returns>
    Public Shared Function GetPasswordInfoExpirationDate(ci As Connector, ByRef fEx As Exception) As Date
        ' Builds its own client for the account service instead of using a Connector port, with
        ' the same credentials as the data box connection. Any failure gives Date.MaxValue instead
        ' of a date.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        Dim httpBinding As New BasicHttpBinding
        httpBinding.BypassProxyOnLocal = True
        httpBinding.CloseTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.MaxBufferPoolSize = 100000
        ' The binding rejects replies larger than 100000 bytes.
        httpBinding.MaxReceivedMessageSize = 100000
        httpBinding.MessageEncoding = WSMessageEncoding.Text
        httpBinding.Name = "DSWS"

        httpBinding.OpenTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.UseDefaultWebProxy = False
        ' With a proxy configured, a WebProxy holding the connection's credentials becomes
        ' WebRequest.DefaultWebProxy for the whole process, and the binding switches to that
        ' default proxy. Without one, no proxy is used.
        If ci.InternalCI.Proxy IsNot Nothing Then
            httpBinding.ProxyAddress = ci.InternalCI.Proxy.Address
            Dim wp As New WebProxy(ci.InternalCI.Proxy.Address)
            wp.Credentials = ci.InternalCI.Credentials
            WebRequest.DefaultWebProxy = wp
            httpBinding.UseDefaultWebProxy = True
            httpBinding.BypassProxyOnLocal = ci.InternalCI.Proxy.BypassProxyOnLocal
        End If
        httpBinding.ReceiveTimeout = New System.TimeSpan(0, 0, 30)
        Dim tmpHttpTransportSecurity As New HttpTransportSecurity
        tmpHttpTransportSecurity.ClientCredentialType = HttpClientCredentialType.Basic
        tmpHttpTransportSecurity.ProxyCredentialType = HttpProxyCredentialType.Basic
        tmpHttpTransportSecurity.Realm = "ISDS - DS"

        ' Transport mode sends Basic credentials only over https. A plain http address is handled
        ' after the address is resolved below.
        Dim basicHttpSecurity As New BasicHttpSecurity With {.Mode = BasicHttpSecurityMode.Transport,
                                                             .Transport = New HttpTransportSecurity With {.ClientCredentialType = HttpClientCredentialType.Basic,
                                                                                                          .ProxyCredentialType = HttpProxyCredentialType.Basic}}
        httpBinding.Security = basicHttpSecurity
        httpBinding.SendTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.TextEncoding = System.Text.Encoding.UTF8

        Dim uri = "https://ws1.mojedatovaschranka.cz/DS/DsManage"
        ' TestDS picks the test service address instead of the production one.
        If ci.InternalCI.TestDS Then
            uri = "https://ws1.czebox.cz/DS/DsManage"
        End If
        ' The address passes through ci.UrlFromWS before use, and the scheme check below looks at
        ' the result.
        uri = ci.UrlFromWS(uri)
        ' Over plain http (a local address from the settings) the credentials go without TLS.
        If uri.StartsWith("http:", StringComparison.OrdinalIgnoreCase) Then
            httpBinding.Security.Mode = BasicHttpSecurityMode.TransportCredentialOnly
        End If

        Dim endpoint As New System.ServiceModel.EndpointAddress(uri)
        Dim connectInfo As IWSConnect = Nothing
        Dim response As ISDSAccount.GetPasswordInfoResponse = Nothing
        Dim client As New ISDSAccount.DataBoxAccessPortTypeClient(httpBinding, endpoint)

        Dim dummyInput = New ISDSAccount.tDummyInput With {.dbDummy = String.Empty}
        Dim request = New ISDSAccount.GetPasswordInfoRequest With {.GetPasswordInfo = dummyInput}

        connectInfo = ci.InternalCI
        ' The account service is called with the connection's user name and password. A client
        ' certificate is added only if the connection has one.
        client.ClientCredentials.UserName.Password = connectInfo.Credentials.Password
        client.ClientCredentials.UserName.UserName = connectInfo.Credentials.UserName
        If connectInfo.Certificate IsNot Nothing Then
            client.ClientCredentials.ClientCertificate.Certificate = connectInfo.Certificate
        End If

        Try

            Try
                client.Open()
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                System.Net.ServicePointManager.Expect100Continue = False
                ' A failure in Open or in the call is kept in fEx and not thrown. fEx is not
                ' cleared on entry, so it holds its old value when nothing fails.
                response = client.GetPasswordInfo(request)
            Catch ex As Exception
                fEx = ex
            End Try
        Finally
            ' Close runs whether or not the call succeeded, so the channel is released before the
            ' response is examined. A faulted channel cannot be closed and is aborted instead.
            If client.State = CommunicationState.Faulted Then
                client.Abort()
            Else
                client.Close()
            End If
        End Try

        ' Date.MaxValue is returned for a missing reply, a status other than "0000" or a missing
        ' date. Only thrown exceptions set fEx, so a bad status gives Date.MaxValue while fEx
        ' stays untouched.
        If response IsNot Nothing Then
            If response.GetPasswordInfoResponse1 IsNot Nothing Then
                If response.GetPasswordInfoResponse1.dbStatus IsNot Nothing Then
                    If response.GetPasswordInfoResponse1.dbStatus.dbStatusCode = "0000" Then
                        If response.GetPasswordInfoResponse1.pswExpDate.HasValue Then
                            ' HasValue was checked above, so converting the nullable pswExpDate to
                            ' Date cannot fail here.
                            Return response.GetPasswordInfoResponse1.pswExpDate
                        End If
                    End If
                End If
            End If
        End If

        Return Date.MaxValue
    End Function

#End Region

#Region "VoDZ"

    ''' <summary>
    ''' Builds the file section of a big message from two sources: inline files, whose content
    ''' travels in the message, and upload replies, which become external references by attachment
    ''' ID and two hashes. Every entry gets the meta type "meta". Nothing entries in uploaded are
    ''' skipped, because a failed VoDZ_UploadAttachment returns Nothing.
    ''' </summary>
    Public Shared Function VoDZ_CreateAttachments(files As List(Of WSDM_VoDZ.UploadAttachmentDmFile), uploaded As List(Of WSDM_VoDZ.UploadAttachmentResponse)) As WSDM_VoDZ.tBigMessageInputDmFiles
        Dim dmFiles As New List(Of WSDM_VoDZ.tBigMessageInputDmFilesDmFile)
        Dim dmExtFiles As New List(Of WSDM_VoDZ.tBigMessageInputDmFilesDmExtFile)

        For Each f In files
            Dim d = New WSDM_VoDZ.tBigMessageInputDmFilesDmFile With
            {.dmFileDescr = f.dmFileDescr,
            .dmEncodedContent = f.dmEncodedContent,
            .dmMimeType = f.dmMimeType,
            .dmFileMetaType = "meta"}
            dmFiles.Add(d)
        Next

        For Each f In uploaded.Where(Function(x) x IsNot Nothing)
            ' Both hash values and their algorithm names are copied. Each non-Nothing reply must
            ' carry dmAttHash1 and dmAttHash2, or reading .Value throws.
            Dim d = New WSDM_VoDZ.tBigMessageInputDmFilesDmExtFile With {.dmFileMetaType = "meta",
                                                                         .dmAttID = f.dmAttID,
                                                                         .dmAttHash1 = f.dmAttHash1.Value,
                                                                         .dmAttHash2 = f.dmAttHash2.Value,
                                                                         .dmAttHash1Alg = f.dmAttHash1.AttHashAlg,
                                                                         .dmAttHash2Alg = f.dmAttHash2.AttHashAlg}
            dmExtFiles.Add(d)
        Next

        ' Empty inputs give empty arrays, not Nothing, in both fields.
        Return New WSDM_VoDZ.tBigMessageInputDmFiles With {.dmFile = dmFiles.ToArray, .dmExtFile = dmExtFiles.ToArray}
    End Function

    ''' <summary>
    ''' Wraps bytes and a file name for VoDZ_UploadAttachment. The MIME type is looked up from the
    ''' extension alone, dot included, so a name ending in .pdf passes ".pdf" to GetMimeMapping.
    ''' </summary>
    Public Shared Function VoDZ_CreateAttachment(content As Byte(), filename As String) As WSDM_VoDZ.UploadAttachmentDmFile
        Dim res As New WSDM_VoDZ.UploadAttachmentDmFile
        res.dmEncodedContent = content
        res.dmFileDescr = filename
        res.dmMimeType = MimeMapping.MimeUtility.GetMimeMapping(Path.GetExtension(filename))
        Return res
    End Function

    ''' <summary>
    ''' Replaces dmFiles on an IncomingMessage whose ReturnedMessage.dmDm already exists, such as
    ''' one built by TransformBigMessageToIncomeMessage. The mapping is the same one DownloadVODZ
    ''' does inline.
    ''' </summary>
    Public Sub FillAttachmentsIntoMessageFromBigMessage(atts As List(Of WSDM_VoDZ.DownloadAttachmentResponse), inputMessage As IncomingMessage)
        Dim dmFiles As New List(Of WSDM_Operations.tFilesArrayDmFile)

        For Each f In atts
            Dim dmFile As New WSDM_Operations.tFilesArrayDmFile
            dmFile.dmFileDescr = f.dmFile.dmFileDescr
            dmFile.Item = f.dmFile.dmEncodedContent
            dmFile.dmMimeType = f.dmFile.dmMimeType
            ' Enum.Parse matches the text against the member names of the meta type enum and
            ' throws ArgumentException when none matches. The Object it returns is converted to
            ' the enum implicitly.
            dmFile.dmFileMetaType = [Enum].Parse(GetType(WSDM_Operations.tFilesArrayDmFileDmFileMetaType), f.dmFile.dmFileMetaType)
            dmFiles.Add(dmFile)
        Next
        inputMessage.ReturnedMessage.dmDm.dmFiles = dmFiles.ToArray()
    End Sub

    ''' <summary>
    ''' Copies the header fields of a downloaded big message into the ordinary returned-message
    ''' types, so the rest of the program can treat it as an IncomingMessage. Files and signature
    ''' are not set here; DownloadVODZ adds them afterwards. mess.dmReturnedMessage, its dmDm and
    ''' its dmHash must all be non-Nothing, or a NullReferenceException is thrown.
    ''' </summary>
    Public Shared Function TransformBigMessageToIncomeMessage(mess As WSDM_VoDZ.BigMessageDownloadResponse) As IncomingMessage
        Dim inputMessage = New IncomingMessage
        inputMessage.ReturnedMessage = New WSDM_Operations.tReturnedMessage
        inputMessage.ReturnedMessage.dmAcceptanceTime = mess.dmReturnedMessage.dmAcceptanceTime
        inputMessage.ReturnedMessage.dmDeliveryTime = mess.dmReturnedMessage.dmDeliveryTime
        inputMessage.ReturnedMessage.dmDm = New WSDM_Operations.tReturnedMessageDmDm With {
                    .dbIDRecipient = mess.dmReturnedMessage.dmDm.dbIDRecipient,
                    .dmSenderIdent = mess.dmReturnedMessage.dmDm.dmSenderIdent,
                    .dbIDSender = mess.dmReturnedMessage.dmDm.dbIDSender,
                    .dmSender = mess.dmReturnedMessage.dmDm.dmSender,
                    .dmRecipientIdent = mess.dmReturnedMessage.dmDm.dmRecipientIdent,
                    .dmAllowSubstDelivery = mess.dmReturnedMessage.dmDm.dmAllowSubstDelivery,
                    .dmAmbiguousRecipient = mess.dmReturnedMessage.dmDm.dmAmbiguousRecipient,
                    .dmAmbiguousRecipientSpecified = mess.dmReturnedMessage.dmDm.dmAmbiguousRecipientSpecified,
                    .dmAnnotation = mess.dmReturnedMessage.dmDm.dmAnnotation,
                    .dmID = mess.dmReturnedMessage.dmDm.dmID,
                    .dmLegalTitleLaw = mess.dmReturnedMessage.dmDm.dmLegalTitleLaw,
                    .dmLegalTitlePar = mess.dmReturnedMessage.dmDm.dmLegalTitlePar,
                    .dmLegalTitlePoint = mess.dmReturnedMessage.dmDm.dmLegalTitlePoint,
                    .dmLegalTitleSect = mess.dmReturnedMessage.dmDm.dmLegalTitleSect,
                    .dmLegalTitleYear = mess.dmReturnedMessage.dmDm.dmLegalTitleYear,
                    .dmPersonalDelivery = mess.dmReturnedMessage.dmDm.dmPersonalDelivery,
                    .dmRecipient = mess.dmReturnedMessage.dmDm.dmRecipient,
                    .dmRecipientAddress = mess.dmReturnedMessage.dmDm.dmRecipientAddress,
                    .dmRecipientOrgUnit = mess.dmReturnedMessage.dmDm.dmRecipientOrgUnit,
                    .dmRecipientOrgUnitNum = mess.dmReturnedMessage.dmDm.dmRecipientOrgUnitNum,
                    .dmRecipientRefNumber = mess.dmReturnedMessage.dmDm.dmRecipientRefNumber,
                    .dmSenderAddress = mess.dmReturnedMessage.dmDm.dmSenderAddress,
                    .dmSenderOrgUnit = mess.dmReturnedMessage.dmDm.dmSenderOrgUnit,
                    .dmSenderOrgUnitNum = mess.dmReturnedMessage.dmDm.dmSenderOrgUnitNum,
                    .dmSenderRefNumber = mess.dmReturnedMessage.dmDm.dmSenderRefNumber,
                    .dmSenderType = mess.dmReturnedMessage.dmDm.dmSenderType,
                    .dmToHands = mess.dmReturnedMessage.dmDm.dmToHands
                }
        inputMessage.ReturnedMessage.dmQTimestamp = mess.dmReturnedMessage.dmQTimestamp
        ' The hash is rebuilt in the Operations type, keeping both its value and its algorithm
        ' name.
        inputMessage.ReturnedMessage.dmHash = New WSDM_Operations.tHash With {
                    .Value = mess.dmReturnedMessage.dmHash.Value,
                    .algorithm = mess.dmReturnedMessage.dmHash.algorithm
                }
        inputMessage.ReturnedMessage.dmMessageStatus = mess.dmReturnedMessage.dmMessageStatus
        inputMessage.ReturnedMessage.dmQTimestamp = mess.dmReturnedMessage.dmQTimestamp
        inputMessage.ReturnedMessage.dmAttachmentSize = mess.dmReturnedMessage.dmAttachmentSize
        inputMessage.ReturnedMessage.dmType = mess.dmReturnedMessage.dmType
        Return inputMessage
    End Function

    ''' <summary>
    ''' Podpora pro VoDZ - download zprávy a všech příloh
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function DownloadVODZ(connector As Connector, ByRef fEx As Exception,
                                        dmID As String) As IncomingMessage
        ' Steps run in a fixed order: the message, then its signature, then each attachment by
        ' index. Any failure returns Nothing and discards everything fetched so far. fEx must be
        ' Nothing on entry, because it is tested after each step without being cleared.
        Dim inputMessage As IncomingMessage = Nothing

        ' connector.DataBoxOperationsVODZUri goes in as the url argument of every VoDZ_ call made
        ' here.
        Dim big = VoDZ_BigMessageDownload(connector, fEx, dmID, connector.DataBoxOperationsVODZUri)
        If fEx IsNot Nothing Then
            Return Nothing
        End If

        ' transform everything into IncomingMessage format
        inputMessage = TransformBigMessageToIncomeMessage(big)

        ' call the SignedBigMessageDownload method
        Dim bmSignature = VoDZ_SignedBigMessageDownload(connector, fEx, dmID, connector.DataBoxOperationsVODZUri)
        If fEx IsNot Nothing Then
            Return Nothing
        End If
        ' The transform leaves Signature unset, so it is filled from this second call.
        inputMessage.Signature = bmSignature.dmSignature

        ' attsNum arrives as text, and indexes run from 0 to attsNum - 1, so "3" downloads indexes
        ' 0, 1 and 2. When attsNum is not numeric, no attachment is fetched and dmFiles stays
        ' unset.
        If IsNumeric(big.dmReturnedMessage.attsNum) Then
            Dim attachments = New List(Of WSDM_VoDZ.DownloadAttachmentResponse)
            Dim lastAttachment As Integer = Integer.Parse(big.dmReturnedMessage.attsNum) - 1
            For j As Integer = 0 To lastAttachment
                ' j is an Integer passed to a String parameter, so it is sent as its decimal text.
                Dim attachment = VoDZ_DownloadAttachment(connector, fEx, dmID, j, connector.DataBoxOperationsVODZUri)
                If fEx IsNot Nothing Then
                    Return Nothing
                End If
                ' A Nothing result without an error is skipped, so the file array can end up
                ' shorter than attsNum.
                If attachment IsNot Nothing Then attachments.Add(attachment)
            Next

            Dim dmf = New List(Of WSDM_Operations.tFilesArrayDmFile)
            For Each att As WSDM_VoDZ.DownloadAttachmentResponse In attachments
                ' Each downloaded file becomes an ordinary file entry, and its meta type text is
                ' parsed into the enum as in FillAttachmentsIntoMessageFromBigMessage.
                Dim file = New WSDM_Operations.tFilesArrayDmFile With {.dmFileDescr = att.dmFile.dmFileDescr,
                                                                       .dmFileMetaType = [Enum].Parse(GetType(Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tFilesArrayDmFileDmFileMetaType), att.dmFile.dmFileMetaType),
                                                                       .dmMimeType = att.dmFile.dmMimeType,
                                                                       .Item = att.dmFile.dmEncodedContent}
                dmf.Add(file)
            Next
            inputMessage.ReturnedMessage.dmDm.dmFiles = dmf.ToArray()
        End If

        Return inputMessage
    End Function

    Public Shared Function VoDZ_BigMessageDownload(ci As Connector, ByRef fEx As Exception,
                                                   dmId As String, Optional url As String = "https://www.mojedatovaschranka.cz/static/wsdl/v20") As WSDM_VoDZ.BigMessageDownloadResponse
        ' Each VoDZ_ call below follows one pattern. It calls the port from ci.CallWSVoDZ, returns
        ' the reply only when its status is "0000", and otherwise returns Nothing with fEx holding
        ' an ISDSException coded "9999". A reply without a status returns Nothing and leaves fEx
        ' as it was. The Replace calls switch the host name in url to the one that matches TestDS.
        If ci.InternalCI.TestDS Then
            url = url.Replace("mojedatovaschranka", "czebox")
        Else
            url = url.Replace("czebox", "mojedatovaschranka")
        End If
        ' stažení zprávy
        Dim dmDownload = New WSDM_VoDZ.BigMessageDownload With {.dmID = dmId}

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            Dim res = ci.CallWSVoDZ(False).BigMessageDownload(dmDownload)
            If res IsNot Nothing Then
                If res.dmStatus IsNot Nothing AndAlso res.dmStatus.dmStatusCode = "0000" Then
                    Return res
                ElseIf res.dmStatus IsNot Nothing AndAlso res.dmStatus.dmStatusCode <> "0000" Then
                    ' The server's code goes into the message text, not into the exception's code,
                    ' which is "9999" here.
                    fEx = New ISDSException("9999", $"VoDZ_BigMessageDownload - {res?.dmStatus?.dmStatusCode} - {res?.dmStatus?.dmStatusMessage}")
                End If
            End If
            If res Is Nothing Then fEx = New ISDSException("9999", "Result is null")
        Catch ex As Exception
            fEx = ex
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same steps as VoDZ_BigMessageDownload, using the signed download operation. DownloadVODZ
    ''' reads dmSignature from this reply.
    ''' </summary>
    Public Shared Function VoDZ_SignedBigMessageDownload(ci As Connector, ByRef fEx As Exception,
                                                   dmId As String, Optional url As String = "https://www.mojedatovaschranka.cz/static/wsdl/v20") As WSDM_VoDZ.SignedBigMessageDownloadResponse
        If ci.InternalCI.TestDS Then
            url = url.Replace("mojedatovaschranka", "czebox")
        Else
            url = url.Replace("czebox", "mojedatovaschranka")
        End If
        ' stáhnutí zprávy jako SignedBigMessage
        Dim dmDownloadSigned = New WSDM_VoDZ.SignedBigMessageDownload With {.dmID = dmId}

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            Dim res = ci.CallWSVoDZ(False).SignedBigMessageDownload(dmDownloadSigned)
            If res IsNot Nothing Then
                If res.dmStatus IsNot Nothing AndAlso res.dmStatus.dmStatusCode = "0000" Then
                    Return res
                ElseIf res.dmStatus IsNot Nothing AndAlso res.dmStatus.dmStatusCode <> "0000" Then
                    fEx = New ISDSException("9999", $"VoDZ_SignedBigMessageDownload - {res?.dmStatus?.dmStatusCode} - {res?.dmStatus?.dmStatusMessage}")
                End If
            End If
            If res Is Nothing Then fEx = New ISDSException("9999", "Result is null")
        Catch ex As Exception
            fEx = ex
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' attachmentNumber is sent as attNum. DownloadVODZ passes indexes from 0 up to attsNum - 1.
    ''' </summary>
    Public Shared Function VoDZ_DownloadAttachment(ci As Connector, ByRef fEx As Exception,
                                                   dmId As String, attachmentNumber As String,
                                                   Optional url As String = "https://www.mojedatovaschranka.cz/static/wsdl/v20") As WSDM_VoDZ.DownloadAttachmentResponse
        If ci.InternalCI.TestDS Then
            url = url.Replace("mojedatovaschranka", "czebox")
        Else
            url = url.Replace("czebox", "mojedatovaschranka")
        End If
        ' download přílohy
        Dim attRes As WSDM_VoDZ.DownloadAttachmentResponse = Nothing
        Dim attDownload = New WSDM_VoDZ.DownloadAttachment With {.dmID = dmId,
                                                                 .attNum = attachmentNumber}

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            attRes = ci.CallWSVoDZ(False).DownloadAttachment(attDownload)

            If attRes IsNot Nothing Then
                If attRes.dmStatus IsNot Nothing AndAlso attRes.dmStatus.dmStatusCode = "0000" Then
                    Return attRes
                ElseIf attRes.dmStatus IsNot Nothing AndAlso attRes.dmStatus.dmStatusCode <> "0000" Then
                    fEx = New ISDSException("9999", $"VoDZ_DownloadAttachment - {attRes?.dmStatus?.dmStatusCode} - {attRes?.dmStatus?.dmStatusMessage}")
                End If
            End If
            If attRes Is Nothing Then fEx = New ISDSException("9999", "Result is null")
        Catch ex As Exception
            fEx = ex
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Uploads one file. The reply's dmAttID and hashes are what VoDZ_CreateAttachments later turns
    ''' into an external file reference.
    ''' </summary>
    Public Shared Function VoDZ_UploadAttachment(ci As Connector, ByRef fEx As Exception,
                                                 file As WSDM_VoDZ.UploadAttachmentDmFile,
                                                 Optional url As String = "https://www.mojedatovaschranka.cz/static/wsdl/v20") As WSDM_VoDZ.UploadAttachmentResponse
        If ci.InternalCI.TestDS Then
            url = url.Replace("mojedatovaschranka", "czebox")
        Else
            url = url.Replace("czebox", "mojedatovaschranka")
        End If
        Dim uaRes As WSDM_VoDZ.UploadAttachmentResponse = Nothing
        Dim uaInput = New WSDM_VoDZ.UploadAttachment With {.dmFile = file}

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            uaRes = ci.CallWSVoDZ(False).UploadAttachment(uaInput)

            If uaRes IsNot Nothing Then
                If uaRes.dmStatus IsNot Nothing AndAlso uaRes.dmStatus.dmStatusCode = "0000" Then
                    Return uaRes
                ElseIf uaRes.dmStatus IsNot Nothing AndAlso uaRes.dmStatus.dmStatusCode <> "0000" Then
                    fEx = New ISDSException("9999", $"VoDZ_UploadAttachment: {uaRes?.dmStatus?.dmStatusCode} - {uaRes?.dmStatus?.dmStatusMessage}")
                End If
            End If
            If uaRes Is Nothing Then fEx = New ISDSException("9999", "Result is null")
        Catch ex As Exception
            fEx = ex
        End Try

        Return Nothing
    End Function

    'The bigMessageCreate method serves to upload the message.
    Public Shared Function VoDZ_CreateBigMessage(ci As Connector, ByRef fEx As Exception, files As WSDM_VoDZ.tBigMessageInputDmFiles, envelope As WSDM_VoDZ.tBigMessEnvelope,
                                                 Optional url As String = "https://www.mojedatovaschranka.cz/static/wsdl/v20") As WSDM_VoDZ.tBigMessageOutput
        If ci.InternalCI.TestDS Then
            url = url.Replace("mojedatovaschranka", "czebox")
        Else
            url = url.Replace("czebox", "mojedatovaschranka")
        End If
        Dim bmRes As WSDM_VoDZ.tBigMessageOutput = Nothing
        ' The file list and envelope prepared by Operations_VODZ_CreateBigMessage are combined
        ' into one input and sent without further checks.
        Dim bmInput = New WSDM_VoDZ.tBigMessageInput With {.dmFiles = files, .dmEnvelope = envelope}

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False
            bmRes = ci.CallWSVoDZ(False).CreateBigMessage(bmInput)
            If bmRes IsNot Nothing Then
                If bmRes.dmStatus IsNot Nothing AndAlso bmRes.dmStatus.dmStatusCode = "0000" Then
                    Return bmRes
                ElseIf bmRes.dmStatus IsNot Nothing AndAlso bmRes.dmStatus.dmStatusCode <> "0000" Then
                    fEx = New ISDSException("9999", $"VoDZ_UploadAttachment: {bmRes?.dmStatus?.dmStatusCode} - {bmRes?.dmStatus?.dmStatusMessage}")
                End If
            End If
            ' Both status reads use ?., so building this message cannot throw when the reply is
            ' Nothing.
            If bmRes Is Nothing Then fEx = New ISDSException("9999", $"Result is null {bmRes?.dmStatus?.dmStatusCode} - {bmRes?.dmStatus?.dmStatusMessage}")
        Catch ex As Exception
            fEx = ex
        End Try

        ' After the Try, a reply with a failed status overwrites fEx once more, now with the
        ' server's own code as the exception code. Callers therefore see the real code rather than
        ' "9999".
        If bmRes IsNot Nothing AndAlso bmRes.dmStatus IsNot Nothing AndAlso bmRes.dmStatus.dmStatusCode <> "0000" Then
            fEx = New ISDSException(bmRes.dmStatus.dmStatusCode.ToString,
                                    $"Result is not OK - {bmRes?.dmStatus?.dmStatusCode} - {bmRes?.dmStatus?.dmStatusMessage}")
        End If

        ' Every path except the successful return above ends here with Nothing.
        Return Nothing
    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Builds the same binding that GetPasswordInfoExpirationDate creates inline. It uses UTF-8
    ''' text encoding, 30-second open, close, send and receive timeouts, 100000-byte message limits
    ''' and Basic credentials over transport security.
    ''' </summary>
    Private Shared Function CreateBinding(ci As Connector) As BasicHttpBinding
        Dim httpBinding As New BasicHttpBinding
        httpBinding.BypassProxyOnLocal = True
        httpBinding.CloseTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.MaxBufferPoolSize = 100000
        httpBinding.MaxReceivedMessageSize = 100000
        httpBinding.MessageEncoding = WSMessageEncoding.Text
        httpBinding.Name = "DSWS"

        httpBinding.OpenTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.UseDefaultWebProxy = False
        If ci.InternalCI.Proxy IsNot Nothing Then
            httpBinding.ProxyAddress = ci.InternalCI.Proxy.Address
            Dim wp As New WebProxy(ci.InternalCI.Proxy.Address)
            wp.Credentials = ci.InternalCI.Credentials
            ' This assignment reaches every request in the process that uses the default proxy,
            ' not only bindings built here.
            WebRequest.DefaultWebProxy = wp
            httpBinding.UseDefaultWebProxy = True
            httpBinding.BypassProxyOnLocal = ci.InternalCI.Proxy.BypassProxyOnLocal
        End If
        httpBinding.ReceiveTimeout = New System.TimeSpan(0, 0, 30)
        Dim tmpHttpTransportSecurity As New HttpTransportSecurity
        tmpHttpTransportSecurity.ClientCredentialType = HttpClientCredentialType.Basic
        tmpHttpTransportSecurity.ProxyCredentialType = HttpProxyCredentialType.Basic
        tmpHttpTransportSecurity.Realm = "ISDS - DS"

        ' Transport mode needs an https endpoint. Unlike the inline copy, this builder does not
        ' switch to TransportCredentialOnly for http addresses.
        Dim basicHttpSecurity As New BasicHttpSecurity With {.Mode = BasicHttpSecurityMode.Transport,
                                                             .Transport = New HttpTransportSecurity With {.ClientCredentialType = HttpClientCredentialType.Basic,
                                                                                                          .ProxyCredentialType = HttpProxyCredentialType.Basic}}
        httpBinding.Security = basicHttpSecurity
        httpBinding.SendTimeout = New System.TimeSpan(0, 0, 30)
        httpBinding.TextEncoding = System.Text.Encoding.UTF8

        Return httpBinding
    End Function

#End Region 'Private

End Class
