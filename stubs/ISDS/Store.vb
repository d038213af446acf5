' Stands in for the ISDS web services: the operations, worked on the state file's data boxes, users and messages.
'
' Message states as ISDS numbers them: 1 submitted, 2 time-stamped, 4 delivered to the box,
' 6 accepted (the recipient downloaded it), 7 read (marked as downloaded).
' An id the caller's box may not see is answered with status 1219, an unknown recipient box with
' 1214, a search without results with 5001; "0000" is success.
Public Class Store

    Private Const NotFound As String = "1219"
    Private ReadOnly _file As String
    Private ReadOnly _cert As X509Certificate2
    Private ReadOnly _stateSerializer As New XmlSerializer(GetType(IsdsState))
    Private ReadOnly _dmSerializer As New XmlSerializer(GetType(WSDM_Operations.tReturnedMessageDmDm), New XmlRootAttribute("dmDm") With {.Namespace = Program.V20})

    Public ReadOnly Property State As IsdsState

    Public Sub New(file As String, cert As X509Certificate2)
        _file = file
        _cert = cert
        Using s As New FileStream(file, FileMode.Open, FileAccess.Read)
            State = CType(_stateSerializer.Deserialize(s), IsdsState)
        End Using
    End Sub

    Private Sub Save()
        Dim tmp As String = _file & ".tmp"
        Using s As New FileStream(tmp, FileMode.Create)
            _stateSerializer.Serialize(s, State)
        End Using
        File.Copy(tmp, _file, True)
        File.Delete(tmp)
    End Sub

    ''' <summary>Answers one operation for the logged-in user; the result is the operation's response type.</summary>
    Public Function Handle(op As String, request As Object, user As User) As Object
        Dim box As String = user.dbID
        Select Case op
            ' ---- dm_info
            Case "GetListOfSentMessages"
                Dim r As WSDM_Info.tListOfSentInput = request
                ' Passing Nothing as the status filter lists sent messages in every state; ISDS
                ' applies dmStatusFilter to sent lists as it does to received ones.
                Return ListOf(State.Messages.Where(Function(m) m.Dm.dbIDSender = box), r.dmFromTime, r.dmToTime, Nothing, r.dmOffset, r.dmLimit)
            Case "GetListOfReceivedMessages"
                Dim r As WSDM_Info.tListOfFReceivedInput = request
                Return ListOf(State.Messages.Where(Function(m) m.Dm.dbIDRecipient = box AndAlso
                                                       (String.IsNullOrEmpty(r.dmRecipientOrgUnitNum) OrElse m.Dm.dmRecipientOrgUnitNum = r.dmRecipientOrgUnitNum)),
                              r.dmFromTime, r.dmToTime, r.dmStatusFilter, r.dmOffset, r.dmLimit)
            Case "GetMessageStateChanges"
                Dim r As WSDM_Info.tGetStateChangesInput = request
                Dim recs As New List(Of WSDM_Info.tStateChangesRecord)
                For Each m In State.Messages.Where(Function(x) x.Dm.dbIDSender = box OrElse x.Dm.dbIDRecipient = box)
                    For Each c In m.StateChanges.Where(Function(x) InWindow(x.Time, r.dmFromTime, r.dmToTime))
                        recs.Add(New WSDM_Info.tStateChangesRecord With {.dmID = m.Dm.dmID, .dmMessageStatus = c.Status.ToString()})
                    Next
                Next
                Return New WSDM_Info.tGetStateChangesOutput With {.dmRecords = New WSDM_Info.tStateChangesArray With {.dmRecord = recs.ToArray()}, .dmStatus = InfoStatus("0000")}
            Case "GetDeliveryInfo"
                Dim m As Message = Find(CType(request, WSDM_Info.tIDMessInput).dmID, box, True)
                If m Is Nothing Then Return New WSDM_Info.tDeliveryMessageOutput With {.dmStatus = InfoStatus(NotFound)}
                Return New WSDM_Info.tDeliveryMessageOutput With {.dmDelivery = Delivery(m), .dmStatus = InfoStatus("0000")}
            Case "GetSignedDeliveryInfo"
                Dim m As Message = Find(CType(request, WSDM_Info.tIDMessInput).dmID, box, True)
                If m Is Nothing Then Return New WSDM_Info.tSignDelivMessOutput With {.dmStatus = InfoStatus(NotFound)}
                Return New WSDM_Info.tSignDelivMessOutput With {.dmSignature = Sign(DeliveryXml(m)), .dmStatus = InfoStatus("0000")}
            Case "MarkMessageAsDownloaded"
                Dim m As Message = Find(CType(request, WSDM_Info.tIDMessInput).dmID, box, False)
                If m Is Nothing Then Return New WSDM_Info.tMarkMessOutput With {.dmStatus = InfoStatus(NotFound)}
                Accept(m)
                If m.MessageStatus < 7 Then ChangeState(m, 7, Nothing)
                Save()
                Return New WSDM_Info.tMarkMessOutput With {.dmStatus = InfoStatus("0000")}

            ' ---- dm_operations
            Case "CreateMessage"
                Dim r As WSDM_Operations.tMessageCreateInput = request
                Dim m As Message = Create(r.dmEnvelope, r.dmFiles, False, box)
                If m Is Nothing Then Return New WSDM_Operations.tMessageCreateOutput With {.dmStatus = OpsStatus("1214")}
                Return New WSDM_Operations.tMessageCreateOutput With {.dmID = m.Dm.dmID, .dmStatus = OpsStatus("0000")}
            Case "MessageDownload"
                Dim m As Message = Find(CType(request, WSDM_Operations.tIDMessInput).dmID, box, False)
                If m Is Nothing Then Return New WSDM_Operations.tMessDownOutput With {.dmStatus = OpsStatus(NotFound)}
                Accept(m)
                Return New WSDM_Operations.tMessDownOutput With {.dmReturnedMessage = Returned(m), .dmStatus = OpsStatus("0000")}
            Case "SignedMessageDownload", "SignedSentMessageDownload"
                Dim m As Message = Find(CType(request, WSDM_Operations.tIDMessInput).dmID, box, False, op = "SignedSentMessageDownload")
                If m Is Nothing Then Return New WSDM_Operations.tSignedMessDownOutput With {.dmStatus = OpsStatus(NotFound)}
                If op = "SignedMessageDownload" Then Accept(m)
                Return New WSDM_Operations.tSignedMessDownOutput With {.dmSignature = Sign(MessageXml(m)), .dmStatus = OpsStatus("0000")}

            ' ---- db_search
            Case "FindDataBox"
                Dim q As WSDB_Search.tDbOwnerInfo = CType(request, WSDB_Search.tFindDBInput).dbOwnerInfo
                ' Only dbID is compared, so the owner's name, IC, address and type in the query
                ' are ignored, and a query without dbID returns every box; ISDS's FindDataBox
                ' matches on those owner fields.
                Dim found = State.Boxes.Where(Function(b) q Is Nothing OrElse String.IsNullOrEmpty(q.dbID) OrElse b.dbID = q.dbID).
                    Select(Function(b) New WSDB_Search.tDbOwnerInfoExt With {.dbID = b.dbID, .ic = b.ic, .pnFirstName = b.pnFirstName, .pnLastName = b.pnLastName, .firmName = b.firmName, .biDate = b.biDate,
                                                                           .adCity = b.adCity, .adStreet = b.adStreet, .adNumberInStreet = b.adNumberInStreet, .adNumberInMunicipality = b.adNumberInMunicipality, .adZipCode = b.adZipCode, .adState = b.adState,
                                                                           .dbType = CType([Enum].Parse(GetType(WSDB_Search.tDbType), b.dbType), WSDB_Search.tDbType)}).ToArray()
                Dim st As New WSDB_Search.tDbReqStatus With {.dbStatusCode = If(found.Length = 0, "5001", "0000"),
                                                            .dbStatusMessage = If(found.Length = 0, "Žádná schránka neodpovídá zadání.", "Provedeno úspěšně."), .dbStatusRefNumber = ""}
                Return New WSDB_Search.tFindDBOuput With {.dbResults = New WSDB_Search.tDbOwnersArray With {.dbOwnerInfo = found}, .dbStatus = st}

            ' ---- db_access
            Case "GetPasswordInfo"
                Return New Jallevex.DataBox2.Services.ISDSAccount.tGetPasswInfoOutput With {.pswExpDate = user.PasswordExpires,
                    .dbStatus = New Jallevex.DataBox2.Services.ISDSAccount.tDbReqStatus With {.dbStatusCode = "0000", .dbStatusMessage = "Provedeno úspěšně.", .dbStatusRefNumber = ""}}

            ' ---- VoDZ
            Case "UploadAttachment"
                Dim f As WSDM_VoDZ.UploadAttachmentDmFile = CType(request, WSDM_VoDZ.UploadAttachment).dmFile
                Dim a As New Attachment With {.dmAttID = (State.NextAttachmentId).ToString(), .dbID = box, .dmFileDescr = f.dmFileDescr, .dmMimeType = f.dmMimeType, .Content = f.dmEncodedContent}
                State.NextAttachmentId += 1
                State.Attachments.Add(a)
                Save()
                Return New WSDM_VoDZ.UploadAttachmentResponse With {.dmAttID = a.dmAttID,
                    .dmAttHash1 = New WSDM_VoDZ.UploadAttachmentResponseDmAttHash1 With {.AttHashAlg = "SHA-256", .Value = Convert.ToBase64String(SHA256.Create().ComputeHash(a.Content))},
                    .dmAttHash2 = New WSDM_VoDZ.UploadAttachmentResponseDmAttHash2 With {.AttHashAlg = "SHA-512", .Value = Convert.ToBase64String(SHA512.Create().ComputeHash(a.Content))},
                    .dmStatus = VoDZStatus("0000")}
            Case "CreateBigMessage"
                Dim r As WSDM_VoDZ.tBigMessageInput = request
                Dim files As New List(Of WSDM_Operations.tFilesArrayDmFile)
                For Each f In If(r.dmFiles?.dmFile, {})
                    files.Add(New WSDM_Operations.tFilesArrayDmFile With {.dmFileDescr = f.dmFileDescr, .dmMimeType = f.dmMimeType, .Item = f.dmEncodedContent,
                                                                          .dmFileMetaType = [Enum].Parse(GetType(WSDM_Operations.tFilesArrayDmFileDmFileMetaType), f.dmFileMetaType)})
                Next
                For Each x In If(r.dmFiles?.dmExtFile, {})
                    Dim a As Attachment = State.Attachments.FirstOrDefault(Function(y) y.dmAttID = x.dmAttID AndAlso y.dbID = box)
                    If a Is Nothing OrElse x.dmAttHash1 <> Convert.ToBase64String(SHA256.Create().ComputeHash(a.Content)) Then
                        Return New WSDM_VoDZ.tBigMessageOutput With {.dmStatus = VoDZStatus(NotFound, "Příloha " & x.dmAttID & " nebyla nahrána.")}
                    End If
                    files.Add(New WSDM_Operations.tFilesArrayDmFile With {.dmFileDescr = a.dmFileDescr, .dmMimeType = a.dmMimeType, .Item = a.Content,
                                                                          .dmFileMetaType = [Enum].Parse(GetType(WSDM_Operations.tFilesArrayDmFileDmFileMetaType), x.dmFileMetaType)})
                Next
                Dim m As Message = Create(r.dmEnvelope, files.ToArray(), True, box)
                If m Is Nothing Then Return New WSDM_VoDZ.tBigMessageOutput With {.dmStatus = VoDZStatus("1214")}
                Return New WSDM_VoDZ.tBigMessageOutput With {.dmID = m.Dm.dmID, .dmStatus = VoDZStatus("0000")}
            Case "BigMessageDownload"
                Dim m As Message = Find(CType(request, WSDM_VoDZ.BigMessageDownload).dmID, box, False)
                If m Is Nothing Then Return New WSDM_VoDZ.BigMessageDownloadResponse With {.dmStatus = VoDZStatus(NotFound)}
                Accept(m)
                Dim rm As New WSDM_VoDZ.BigMessageDownloadResponseDmReturnedMessage With {.dmDm = New WSDM_VoDZ.BigMessageDownloadResponseDmReturnedMessageDmDm,
                    .dmHash = New WSDM_VoDZ.tHash With {.algorithm = m.HashAlgorithm, .Value = m.HashValue}, .dmQTimestamp = m.QTimestamp,
                    .dmDeliveryTime = m.DeliveryTime, .dmAcceptanceTime = m.AcceptanceTime, .dmMessageStatus = m.MessageStatus.ToString(),
                    .dmAttachmentSize = m.AttachmentSize.ToString(), .attsNum = If(m.Dm.dmFiles, {}).Length.ToString(), .dmType = m.dmType}
                CopyFields(m.Dm, rm.dmDm)
                Return New WSDM_VoDZ.BigMessageDownloadResponse With {.dmReturnedMessage = rm, .dmStatus = VoDZStatus("0000")}
            Case "SignedBigMessageDownload"
                Dim m As Message = Find(CType(request, WSDM_VoDZ.SignedBigMessageDownload).dmID, box, False)
                If m Is Nothing Then Return New WSDM_VoDZ.SignedBigMessageDownloadResponse With {.dmStatus = VoDZStatus(NotFound)}
                Accept(m)
                Return New WSDM_VoDZ.SignedBigMessageDownloadResponse With {.dmSignature = Sign(MessageXml(m)), .dmStatus = VoDZStatus("0000")}
            Case "DownloadAttachment"
                Dim r As WSDM_VoDZ.DownloadAttachment = request
                Dim m As Message = Find(r.dmID, box, True)
                Dim n As Integer
                If m Is Nothing OrElse Not Integer.TryParse(r.attNum, n) OrElse n < 0 OrElse n >= If(m.Dm.dmFiles, {}).Length Then
                    Return New WSDM_VoDZ.DownloadAttachmentResponse With {.dmStatus = VoDZStatus(NotFound)}
                End If
                Dim f As WSDM_Operations.tFilesArrayDmFile = m.Dm.dmFiles(n)
                Return New WSDM_VoDZ.DownloadAttachmentResponse With {.dmStatus = VoDZStatus("0000"),
                    .dmFile = New WSDM_VoDZ.DownloadAttachmentResponseDmFile With {.dmFileDescr = f.dmFileDescr, .dmMimeType = f.dmMimeType,
                                                                                  .dmFileMetaType = f.dmFileMetaType.ToString(), .dmEncodedContent = FileBytes(f)}}
        End Select
        Throw New NotSupportedException("Operation " & op & " is not served by the stand-in.")
    End Function

    ' ---------------------------------------------------------------- messages

    ''' <summary>A new message from the box to the envelope's recipient, delivered at once; Nothing when the recipient box does not exist.</summary>
    Private Function Create(envelope As Object, files As WSDM_Operations.tFilesArrayDmFile(), vodz As Boolean, sender As String) As Message
        Dim dm As New WSDM_Operations.tReturnedMessageDmDm
        CopyFields(envelope, dm)
        Dim rb As Box = State.Boxes.FirstOrDefault(Function(b) b.dbID = dm.dbIDRecipient)
        Dim sb As Box = State.Boxes.First(Function(b) b.dbID = sender)
        If rb Is Nothing Then Return Nothing
        dm.dmID = State.NextMessageId.ToString()
        State.NextMessageId += 1
        dm.dbIDSender = sb.dbID
        dm.dmSender = sb.Name()
        dm.dmSenderAddress = sb.Address()
        dm.dmSenderType = SenderType(sb.dbType)
        dm.dmRecipient = rb.Name()
        dm.dmRecipientAddress = rb.Address()
        dm.dmAmbiguousRecipient = False
        dm.dmAmbiguousRecipientSpecified = True
        dm.dmFiles = files
        Dim m As New Message With {.Dm = dm, .VoDZ = vodz, .dmType = If(CallByName(envelope, "dmType", CallType.Get), "V"),
                                   .AttachmentSize = CInt(Math.Ceiling(If(files, {}).Sum(Function(f) FileBytes(f).Length) / 1024.0))}
        Dim ms As New MemoryStream()
        _dmSerializer.Serialize(ms, dm)
        m.HashAlgorithm = "SHA-256"
        m.HashValue = SHA256.Create().ComputeHash(ms.ToArray())
        ' stands in for the qualified time stamp over the hash: a CMS SignedData of it
        m.QTimestamp = Sign(m.HashValue)
        ChangeState(m, 1, "EV0: Zpráva byla podána.")
        ChangeState(m, 2, Nothing)
        m.DeliveryTime = Date.Now
        ' The message reaches state 4 in the same call that submits it, and nothing later moves it
        ' on without a download or mark. It never reaches state 5, delivery by fiction, which ISDS
        ' applies ten days after delivery when no authorised person has logged in.
        ChangeState(m, 4, "EV5: Zpráva byla dodána do schránky adresáta.")
        State.Messages.Add(m)
        Save()
        Return m
    End Function

    ''' <summary>The message if the box may see it: as its recipient, or as its sender where allowed.</summary>
    Private Function Find(dmID As String, box As String, senderToo As Boolean, Optional senderOnly As Boolean = False) As Message
        Return State.Messages.FirstOrDefault(Function(m) m.Dm.dmID = dmID AndAlso
                                                 If(senderOnly, m.Dm.dbIDSender = box, m.Dm.dbIDRecipient = box OrElse (senderToo AndAlso m.Dm.dbIDSender = box)))
    End Function

    ''' <summary>The recipient downloads a delivered message: it is accepted (delivered by login).</summary>
    Private Sub Accept(m As Message)
        If m.AcceptanceTime.HasValue Then Return
        m.AcceptanceTime = Date.Now
        ChangeState(m, 6, "EV1: Zpráva byla doručena přihlášením oprávněné osoby.")
        Save()
    End Sub

    Private Sub ChangeState(m As Message, status As Integer, eventDescr As String)
        m.MessageStatus = status
        m.StateChanges.Add(New StateChange With {.Time = Date.Now, .Status = status})
        If eventDescr IsNot Nothing Then m.Events.Add(New MessageEvent With {.Time = Date.Now, .Descr = eventDescr})
    End Sub

    Private Function ListOf(msgs As IEnumerable(Of Message), fromTime As Date?, toTime As Date?, statusFilter As String, offset As String, limit As String) As WSDM_Info.tListOfMessOutput
        ' dmStatusFilter: -1 (or empty) all states; otherwise the sum of 2^state of the states wanted
        Dim filter As Long = -1
        If Not String.IsNullOrEmpty(statusFilter) Then filter = CLng(statusFilter)
        Dim skip As Integer = If(String.IsNullOrEmpty(offset), 1, CInt(offset)) - 1
        Dim take As Integer = If(String.IsNullOrEmpty(limit), 1000, CInt(limit))
        Dim recs = msgs.Where(Function(m) InWindow(m.DeliveryTime.Value, fromTime, toTime) AndAlso (filter = -1 OrElse (filter And (1L << m.MessageStatus)) <> 0)).
            OrderBy(Function(m) CLng(m.Dm.dmID)).Skip(Math.Max(skip, 0)).Take(take).Select(AddressOf Record).ToArray()
        Return New WSDM_Info.tListOfMessOutput With {.dmRecords = New WSDM_Info.tRecordsArray With {.dmRecord = recs}, .dmStatus = InfoStatus("0000")}
    End Function

    Private Shared Function InWindow(t As Date, fromTime As Date?, toTime As Date?) As Boolean
        Return (Not fromTime.HasValue OrElse t >= fromTime.Value) AndAlso (Not toTime.HasValue OrElse t <= toTime.Value)
    End Function

    Private Function Record(m As Message) As WSDM_Info.tRecord
        Dim r As New WSDM_Info.tRecord With {.dmMessageStatus = m.MessageStatus.ToString(), .dmDeliveryTime = m.DeliveryTime, .dmAcceptanceTime = m.AcceptanceTime, .dmVODZ = m.VoDZ}
        CopyFields(m.Dm, r)
        Return r
    End Function

    Private Function Returned(m As Message) As WSDM_Operations.tReturnedMessage
        Return New WSDM_Operations.tReturnedMessage With {.dmDm = m.Dm, .dmHash = New WSDM_Operations.tHash With {.algorithm = m.HashAlgorithm, .Value = m.HashValue},
            .dmQTimestamp = m.QTimestamp, .dmDeliveryTime = m.DeliveryTime, .dmAcceptanceTime = m.AcceptanceTime, .dmMessageStatus = m.MessageStatus.ToString(),
            .dmAttachmentSize = m.AttachmentSize.ToString(), .dmType = m.dmType}
    End Function

    Private Function Delivery(m As Message) As WSDM_Info.tDelivery
        Return New WSDM_Info.tDelivery With {.dmDm = New WSDM_Info.tDeliveryDmDm, .dmHash = New WSDM_Info.tHash With {.algorithm = m.HashAlgorithm, .Value = m.HashValue},
            .dmQTimestamp = m.QTimestamp, .dmDeliveryTime = m.DeliveryTime, .dmAcceptanceTime = m.AcceptanceTime, .dmMessageStatus = m.MessageStatus.ToString(),
            .dmEvents = New WSDM_Info.tEventsArray With {.dmEvent = m.Events.Select(Function(e) New WSDM_Info.tEvent With {.dmEventTime = e.Time, .dmEventDescr = e.Descr}).ToArray()}}
    End Function

    ' ---------------------------------------------------------------- signed documents

    ''' <summary>The content of a signed message (ZFO): dmReturnedMessage in the message namespace, its dmDm (with files) in v20.</summary>
    Private Function MessageXml(m As Message) As Byte()
        Dim ns As XNamespace = "http://isds.czechpoint.cz/v20/message"
        Dim rm As New XElement(ns + "dmReturnedMessage", New XAttribute("dmType", m.dmType), DmElement(m.Dm),
                               New XElement(ns + "dmHash", New XAttribute("algorithm", m.HashAlgorithm), Convert.ToBase64String(m.HashValue)),
                               New XElement(ns + "dmQTimestamp", Convert.ToBase64String(m.QTimestamp)),
                               New XElement(ns + "dmDeliveryTime", Time(m.DeliveryTime)), New XElement(ns + "dmAcceptanceTime", Time(m.AcceptanceTime)),
                               New XElement(ns + "dmMessageStatus", m.MessageStatus), New XElement(ns + "dmAttachmentSize", m.AttachmentSize))
        Return Encoding.UTF8.GetBytes(New XElement(ns + "MessageDownloadResponse", New XAttribute(XNamespace.Xmlns + "p", ns.NamespaceName), rm).ToString())
    End Function

    ''' <summary>The content of a signed delivery info: dmDelivery in the delivery namespace.</summary>
    Private Function DeliveryXml(m As Message) As Byte()
        Dim ns As XNamespace = "http://isds.czechpoint.cz/v20/delivery"
        Dim dm As New WSDM_Operations.tReturnedMessageDmDm
        CopyFields(m.Dm, dm)
        dm.dmFiles = Nothing
        Dim d As New XElement(ns + "dmDelivery", DmElement(dm),
                              New XElement(ns + "dmHash", New XAttribute("algorithm", m.HashAlgorithm), Convert.ToBase64String(m.HashValue)),
                              New XElement(ns + "dmQTimestamp", Convert.ToBase64String(m.QTimestamp)),
                              New XElement(ns + "dmDeliveryTime", Time(m.DeliveryTime)), New XElement(ns + "dmAcceptanceTime", Time(m.AcceptanceTime)),
                              New XElement(ns + "dmMessageStatus", m.MessageStatus),
                              New XElement(ns + "dmEvents", m.Events.Select(Function(e) New XElement(ns + "dmEvent", New XElement(ns + "dmEventTime", Time(e.Time)),
                                                                                                     New XElement(ns + "dmEventDescr", e.Descr)))))
        Return Encoding.UTF8.GetBytes(New XElement(ns + "GetDeliveryInfoResponse", New XAttribute(XNamespace.Xmlns + "q", ns.NamespaceName), d).ToString())
    End Function

    Private Function DmElement(dm As WSDM_Operations.tReturnedMessageDmDm) As XElement
        Dim ms As New MemoryStream()
        _dmSerializer.Serialize(ms, dm)
        ms.Position = 0
        Return XElement.Load(ms)
    End Function

    Private Shared Function Time(t As Date?) As String
        Return If(t.HasValue, XmlConvert.ToString(t.Value, XmlDateTimeSerializationMode.Local), "")
    End Function

    ''' <summary>CMS SignedData over the content, signed with the stand-in's certificate.</summary>
    Private Function Sign(content As Byte()) As Byte()
        Dim cms As New SignedCms(New ContentInfo(content), False)
        cms.ComputeSignature(New CmsSigner(_cert), True)
        Return cms.Encode()
    End Function

    ' ---------------------------------------------------------------- helpers

    ''' <summary>Copies the like-named, like-typed properties (the envelope fields the proxy types share).</summary>
    Private Shared Sub CopyFields(source As Object, target As Object)
        For Each tp As PropertyInfo In target.GetType().GetProperties()
            Dim sp As PropertyInfo = source.GetType().GetProperty(tp.Name)
            If sp IsNot Nothing AndAlso tp.CanWrite AndAlso tp.PropertyType.IsAssignableFrom(sp.PropertyType) Then tp.SetValue(target, sp.GetValue(source))
        Next
    End Sub

    Private Shared Function FileBytes(f As WSDM_Operations.tFilesArrayDmFile) As Byte()
        If TypeOf f.Item Is Byte() Then Return f.Item
        If TypeOf f.Item Is XmlElement Then Return Encoding.UTF8.GetBytes(CType(f.Item, XmlElement).OuterXml)
        Return {}
    End Function

    ''' <summary>ISDS's sender type: 10 authority, 20 company, 30 self-employed person, 40 natural person.</summary>
    Private Shared Function SenderType(dbType As String) As Integer
        If dbType.StartsWith("OVM") Then Return 10
        If dbType.StartsWith("PFO") Then Return 30
        If dbType.StartsWith("PO") Then Return 20
        Return 40
    End Function

    Private Shared Function Text(code As String) As String
        Select Case code
            Case "0000" : Return "Provedeno úspěšně."
            Case "1214" : Return "Schránka adresáta neexistuje."
            Case Else : Return "Zpráva neexistuje nebo k ní nemáte přístup."
        End Select
    End Function

    Private Shared Function InfoStatus(code As String) As WSDM_Info.tStatus
        Return New WSDM_Info.tStatus With {.dmStatusCode = code, .dmStatusMessage = Text(code)}
    End Function

    Private Shared Function OpsStatus(code As String) As WSDM_Operations.tStatus
        Return New WSDM_Operations.tStatus With {.dmStatusCode = code, .dmStatusMessage = Text(code)}
    End Function

    Private Shared Function VoDZStatus(code As String, Optional message As String = Nothing) As WSDM_VoDZ.tStatus
        Return New WSDM_VoDZ.tStatus With {.dmStatusCode = code, .dmStatusMessage = If(message, Text(code))}
    End Function
End Class
