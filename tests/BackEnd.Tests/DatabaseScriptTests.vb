' The program's database script (002_JallevexDataBox2/sql/JallevexDS.sql) on the SQL Server stand-in:
' its procedures called through the core's DatabaseConnector the way the workers call them (same
' parameter order and value forms, results read the same way), and Config, OperationLog and
' DataBoxManager on their tables. Each test has its own box ids and owner.
<Collection("SqlServer")>
Public Class DatabaseScriptTests
    Implements IDisposable

    ''' <summary>
    ''' Shared by the SqlServer collection; gives the server address and port that every connection
    ''' here uses.
    ''' </summary>
    Private ReadOnly _db As SqlServerFixture
    ''' <summary>
    ''' Uses dataConnector storage on the fixture's database with SQL login; it is also the core
    ''' that LoadConfig and StoreChanges work on.
    ''' </summary>
    Private ReadOnly _core As Core
    ''' <summary>
    ''' Passed to every ExecuteSP call.
    ''' </summary>
    Private ReadOnly _interOp As InterOpObject
    ''' <summary>
    ''' Opened in the constructor and closed in Dispose, so each test runs its procedure calls over
    ''' its own connection.
    ''' </summary>
    Private ReadOnly _dbc As DatabaseConnector
    ''' <summary>This test's data box id; other boxes of the test are made from it.</summary>
    Private ReadOnly _box As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 6)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh core, connector and
    ''' random box id. Connect reports failure through its ByRef argument, which the assert checks.
    ''' </summary>
    Public Sub New(db As SqlServerFixture)
        _db = db
        _core = New Core(StorageTypeEnum.dataConnector, db.Server, SqlServerFixture.JallevexDb, False, SqlServerFixture.User, SqlServerFixture.Password)
        _interOp = New InterOpObject(_core, Nothing, Nothing, False, False, False, Nothing)
        _dbc = New DatabaseConnector(_core)
        Dim ex As Exception = Nothing
        _dbc.Connect(ex)
        Assert.Null(ex)
    End Sub

    ''' <summary>
    ''' Only the connector is closed here. Rows a test writes stay in the database, and tests keep
    ''' apart by their box ids.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _dbc.Close()
    End Sub

    ''' <summary>A procedure called with positional values, as the workers call them.</summary>
    Private Function Sp(name As String, inTran As Boolean, ParamArray values As Object()) As Results.StmtStoredProcedureResult
        ' CreateParams keeps the values in the given order, so the order must match the
        ' procedure's parameter list.
        Return _dbc.ExecuteSP(name, SqlParamValue.CreateParams(values), inTran, 60, _interOp)
    End Function

    ''' <summary>The rows of a result set of a call that must have succeeded.</summary>
    Private Shared Function Rows(r As Results.StmtResult, Optional resultSet As Integer = 0) As List(Of Object())
        ' The state is checked first, with the exception message as the failure text, so a failed
        ' call shows the SQL error instead of failing on Results.
        Assert.True(r.State = SqlStmtStateEnum.OK, If(r.Exception Is Nothing, r.State.ToString(), r.Exception.Message))
        Return r.Results(resultSet).Data
    End Function

    ''' <summary>A check or test data written beside the program, with values as @p0, @p1, …</summary>
    Private Function Sql(text As String, ParamArray values As Object()) As Object
        ' Opens its own connection with SQL login outside DatabaseConnector, so test data and
        ' checks do not go through the code under test.
        Return SqlServerFixture.Scalar("Data Source=" & _db.Server & ";Initial Catalog=" & SqlServerFixture.JallevexDb & ";User ID=" & SqlServerFixture.User & ";Password=" & SqlServerFixture.Password, text, values)
    End Function

    <Fact>
    Public Sub SendingPreparesStoresAndFinalizesOutboxItems()
        ' A per-test owner, so the prepare procedure picks up only the rows this test inserts.
        Dim owner = "Vlastník " & _box
        ' 0: two files (raw and XML), 1: no file, 2: one raw file
        Dim ext = Enumerable.Range(0, 3).Select(Function(i) CInt(Sql("INSERT INTO databoxPodatelna (Owner, IDRecipient, PersonalDelivery) VALUES (@p0, @p1, 1); SELECT scope_identity()", owner, "rcp000" & i))).ToArray()
        ' The raw file is written for items 0 and 2. Its FileState is the one later read back as
        ' BinaryNotPacked.
        For Each e In {ext(0), ext(2)}
            Sql("INSERT INTO databoxPodatelnaFiles (ExternalId, FileDescr, FileMetaType, MimeType, FileState, BinaryItem, FileOrgSize) VALUES (@p0, N'a.pdf', N'main', N'application/pdf', 2, @p1, 3)", e, New Byte() {1, 2, 3})
        Next
        ' Only item 0 also gets the XML file, so item 0 has two files, item 2 has one and item 1
        ' has none.
        Sql("INSERT INTO databoxPodatelnaFiles (ExternalId, FileDescr, FileMetaType, FileState, XmlItem) VALUES (@p0, N'b.xml', N'enclosure', 16, N'<a/>')", ext(0))
        ' The log is begun so that its LogId can be passed to the prepare procedure.
        Dim log = OperationLog.CreateLog(_core, "SendMessages")
        Assert.True(log.WriteBegin(_box))
        ' Called without the Sp helper to pass the owner and the log id, with timeout 0 and
        ' outside a transaction.
        Dim prepared = _dbc.ExecuteSP("DataboxSendMessagesPrepareSp", SqlParamValue.CreateParams(owner, log.LogId), False, 0, _interOp)
        Assert.Equal(SqlStmtStateEnum.OK, prepared.State)
        ' Compared as sequences, so the ids must come back in insert order, not just as a set.
        Assert.Equal(Of Object)(ext.Cast(Of Object), prepared.ActiveResult.Data.Select(Function(r) r(0)))
        ' nothing waiting is still a dataset, with no rows
        Dim none = _dbc.ExecuteSP("DataboxSendMessagesPrepareSp", SqlParamValue.CreateParams("Nikdo " & _box, log.LogId), False, 0, _interOp)
        Assert.Equal(SqlStmtStateEnum.OK, none.State)
        Assert.Empty(none.ActiveResult.Data)
        ' The log is closed before the store, update and finalize calls, which run in
        ' transactions.
        log.Close()
        ' the envelope (one row) and the files, read by column name; the new MsgId as the first output
        Dim stored = Sp("DataboxSendMessagesStoreExecuteSp", True, _box, ext(0), Nothing)
        Assert.Equal(SqlStmtStateEnum.OK, stored.State)
        Assert.Equal(0, stored.Severity)
        Assert.Equal(2, stored.Results.Count)
        ' GetDataTable is used so that columns are reached by name, not by position.
        Dim env = stored.Results(0).GetDataTable.Rows
        Assert.Equal(1, env.Count)
        Assert.Equal("rcp0000", env(0)("IDRecipient").ToString)
        Assert.Equal(Of Object)(True, env(0)("PersonalDelivery"))
        ' OVM was never set by the insert, so it comes back as DBNull.
        Assert.IsType(Of DBNull)(env(0)("OVM"))
        Dim files = stored.Results(1).GetDataTable.Rows
        Assert.Equal(2, files.Count)
        ' The rows come in insert order: the raw PDF first, then the XML file.
        Assert.Equal(ZfoPackStateEnum.BinaryNotPacked, CType(files(0)("FileState"), ZfoPackStateEnum))
        Assert.Equal(New Byte() {1, 2, 3}, CType(files(0)("BinaryItem"), Byte()))
        Assert.Equal("main", files(0)("FileMetaType").ToString)
        Assert.Equal(ZfoPackStateEnum.XML, CType(files(1)("FileState"), ZfoPackStateEnum))
        Assert.Equal("<a/>", files(1)("XmlItem").ToString)
        ' The returned value is converted to Integer because Finalize takes it as the MsgId.
        Dim msgId = CType(stored.ReturnedParams.Item(0).Value, Integer)
        ' an item without files is an SQL error, which the worker writes back as 'EC'
        Dim failed = Sp("DataboxSendMessagesStoreExecuteSp", True, _box, ext(1), Nothing)
        Assert.Equal(SqlStmtStateEnum.UserError, failed.State)
        ' The final loop checks that this message contains a word of the procedure's error text.
        Assert.Equal(SqlStmtStateEnum.OK, Sp("DataboxSendMessagesUpdatePodatelnaStavSp", True, ext(1), "EC", failed.Exception.Message).State)
        ' finalized as sent, and as refused by ISDS
        Assert.Equal(SqlStmtStateEnum.OK, Sp("DataboxSendMessagesFinalizeSp", True, ext(0), msgId, "1001", CByte(1), Nothing).State)
        ' Item 2 is stored first to get its own MsgId, then finalized with flag 0 and a text,
        ' which leaves it as "EC" with that text.
        Dim msgId2 = CType(Sp("DataboxSendMessagesStoreExecuteSp", True, _box, ext(2), Nothing).ReturnedParams.Item(0).Value, Integer)
        Assert.Equal(SqlStmtStateEnum.OK, Sp("DataboxSendMessagesFinalizeSp", True, ext(2), msgId2, Nothing, CByte(0), "Odmítnuto ISDS").State)
        Assert.Equal("OD", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", ext(0)))
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOutgoingMessages WHERE MsgId = @p0 AND DataBoxId = @p1 AND ExternalId = @p2 AND Id = N'1001' AND SendStav = 1", msgId, _box, ext(0)))
        For Each c In {(ext(1), "přílohy"), (ext(2), "Odmítnuto ISDS")}
            Assert.Equal("EC", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", c.Item1))
            Assert.Contains(c.Item2, CStr(Sql("SELECT Message FROM databoxPodatelna WHERE ExternalId = @p0", c.Item1)))
        Next
    End Sub

    <Fact>
    Public Sub IncomingMessagesAreListedStoredWithTheirFilesAndLinkedToTheSender()
        ' The first letter of the box id is swapped, so "t1a2b3c" gives the sender box "s1a2b3c",
        ' unique per test.
        Dim sender = "s" & _box.Substring(1)
        ' The sender's client: created, then found with the same ids (FoundType 2 both times); no box id
        ' gives no client (4), with ids the worker can still read as Integer.
        Dim klient = Function(box As String, address As String) Sp("DataboxKlientCreateIfNotFoundSp", True, box, CByte(2), Nothing, "Jan", "Novák", New Date(1980, 1, 2), "Jan Novák", address, "FO", Nothing, Nothing, Nothing, Nothing).ReturnedParams
        Dim made = klient(sender, "Praha 1")
        Assert.All({made(0).Value, made(1).Value}, Sub(v) Assert.IsType(Of Integer)(v))
        ' The second call with the same box must return the same two ids and found type 2, so no
        ' second client is created.
        Assert.Equal(Of Object)({made(0).Value, made(1).Value, CByte(2)}, klient(sender, "Praha 1").Take(3).Select(Function(p) p.Value))
        Dim none = klient(Nothing, Nothing)
        Assert.Equal(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientNotOnISNoDbMatch, CType(none(2).Value, DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum))
        ' Both values must convert with CInt, and their sum must be 0.
        Assert.Equal(0, CInt(none(0).Value) + CInt(none(1).Value))
        ' "dmID,dbIDSender;…": a row for every id, not stored yet (status NULL), the known sender's client
        Dim data = "2001," & sender & ";2002,neznamy"
        ' Rows are keyed by the dmID text in column 0.
        Dim info = Rows(Sp("DataboxIncomingMessagesInfoByIdsSp", False, _box, data)).ToDictionary(Function(r) CStr(r(0)))
        Assert.Equal(2, info.Count)
        Assert.All(info.Values, Sub(r) Assert.IsType(Of DBNull)(r(1)))
        Assert.All(info.Values, Sub(r) Assert.IsType(Of String)(r(2)))
        ' Columns from index 3 on hold the client ids found for the sender.
        Assert.Equal(Of Object)({made(0).Value, made(1).Value}, info("2001").Skip(3))
        ' The unknown sender "neznamy" gets DBNull for the client id.
        Assert.IsType(Of DBNull)(info("2002")(4))
        ' Stored twice in one session as the worker does (one batch per message, #incomingFiles made
        ' or emptied first): the second download replaces the files and keeps the ZFO it lacks.
        Dim names = ("DataBoxId Id MsgAcceptanceTime MsgDeliveryTime MsgMessageStatus MsgHashAlgorithm MsgHash MsgTimestamp MsgAttachmentSize DmAllowSubstDelivery " &
            "DmAnnotation DmLegalTitleLaw DmLegalTitlePar DmLegalTitlePoint DmLegalTitleSect DmLegalTitleYear DmPersonalDelivery DmIDRecipient DmRecipient DmRecipientAddress " &
            "DmRecipientIdent DmRecipientOrgUnit DmRecipientOrgUnitNum DmRecipientOrgRefNumber DmIDSender DmSender DmSenderAddress DmSenderIdent DmSenderOrgUnit DmSenderOrgUnitNum " &
            "DmSenderOrgRefNumber DmAmbiguousRecipient DmToHands ZfoFileName ZfoFileContent ZfoFileState ZfoOrgSize IdKlient IdKlientAdr FoundType UseAcceptanceTime IdVlastnik IdUcet").Split(" "c)
        Dim accepted = New Date(2024, 6, 1, 10, 0, 0)
        For pass = 1 To 2
            ' One batch per pass, in a transaction, so the temp table and the store procedure
            ' share one session.
            Dim batch = _dbc.CreateBatch(True, "dimMsgId", "difSeq")
            ' A # table lives for the session. The first pass creates it; a later pass finds it
            ' and deletes its rows, so old files are not stored again.
            batch.CommandNonQuery("if object_id ('tempdb..#incomingFiles') is null create table #incomingFiles (FileDescr nvarchar(max), FileGuid nvarchar(max), FileMetaType nvarchar(max), Format nvarchar(max), " &
                                  "MimeType nvarchar(max), UpFileGuid nvarchar(max), BinaryItem varbinary(max), XmlItem xml, FileState int, FileOrgSize int, JeXml bit) else delete #incomingFiles", -2)
            ' Take(3 - pass) gives both files on pass 1 and only the PDF on pass 2.
            For Each f In {("x.pdf", New Byte() {4, 5}, CType(Nothing, String)), ("y.xml", CType(Nothing, Byte()), "<b>1</b>")}.Take(3 - pass)
                batch.CommandInsert("#incomingFiles", {New SqlParam("FileDescr", f.Item1), New SqlParam("FileGuid", Nothing), New SqlParam("FileMetaType", "main"), New SqlParam("Format", Nothing),
                    New SqlParam("MimeType", Nothing), New SqlParam("UpFileGuid", Nothing), New SqlParam("BinaryItem", f.Item2), New SqlParam("XmlItem", f.Item3),
                    New SqlParam("FileState", CByte(If(f.Item3 Is Nothing, ZfoPackStateEnum.BinaryNotPacked, ZfoPackStateEnum.XML))), New SqlParam("FileOrgSize", If(f.Item2 Is Nothing, 0, f.Item2.Length)), New SqlParam("JeXML", f.Item3 IsNot Nothing)}, 60)
            Next
            ' The 43 values pair by index with the 43 names. On pass 2 the ZFO name, content and
            ' size are empty, to test that the stored ZFO is kept.
            Dim values As Object() = {_box, "2001", accepted, accepted.AddHours(-1), "4", "SHA-256", New Byte() {1}, New Byte() {2}, "12", True,
                "Faktura", Nothing, Nothing, Nothing, Nothing, Nothing, False, _box, "Já", "Adresa",
                Nothing, Nothing, Nothing, Nothing, sender, "Jan Novák", "Praha 1", Nothing, Nothing, Nothing,
                Nothing, False, Nothing, If(pass = 1, "2001.zfo", Nothing), If(pass = 1, New Byte() {8, 8}, Nothing), CByte(ZfoPackStateEnum.BinaryNotPacked), If(pass = 1, 2, 0), made(0).Value, made(1).Value, CByte(2), True, "Vlastník", "Vlastník"}
            ' Each name is paired with the value at the same index, so a value added in the wrong
            ' place shifts all the parameters after it.
            batch.StoredProcedure("DataboxIncomingMessageStoreSp", names.Select(Function(n, i) New SqlParam(n, values(i))).ToArray(), CType(1, SqlStmtParamsModeEnum), 60)
            ' The result is taken before Close and checked afterwards.
            Dim res = batch.ExecuteBatch
            batch.Close()
            Assert.True(res.State = SqlStmtStateEnum.OK, If(res.StateException Is Nothing, res.State.ToString(), res.StateException.Message))
            ' The counts are 2 after pass 1 and 1 after pass 2, so the second store replaces the
            ' files instead of adding to them.
            Assert.Equal(3 - pass, Sql("SELECT count(*) FROM databoxIncomingFiles f JOIN databoxIncomingMessages m ON m.MsgId = f.MsgId WHERE m.DataBoxId = @p0", _box))
        Next
        ' one message, dated by its acceptance (the account is no OVM), with its ZFO and the sender's client
        Assert.Equal(accepted, Sql("SELECT DeliveryDate FROM databoxIncomingMessages WHERE DataBoxId = @p0 AND Id = N'2001' AND IdKlient = @p1 AND Zfo IS NOT NULL AND ZfoFileName = N'2001.zfo'", _box, made(0).Value))
        ' Read again after storing, the status column, DBNull before, now holds the message status
        ' "4" as a byte.
        Dim again = Rows(Sp("DataboxIncomingMessagesInfoByIdsSp", False, _box, data)).Single(Function(r) CStr(r(0)) = "2001")
        Assert.Equal(Of Object)(CByte(4), again(1))
    End Sub

    <Fact>
    Public Sub DeliveryInfosAreAskedForUntilStoredForTheReportedStatus()
        ' Id 3001 goes into both tables, so each procedure pair is checked against its own table.
        Sql("INSERT INTO databoxOutgoingMessages (DataBoxId, Id, IDRecipient) VALUES (@p0, N'3001', N'rcp0001')", _box)
        Sql("INSERT INTO databoxIncomingMessages (DataBoxId, Id) VALUES (@p0, N'3001')", _box)
        ' Each tuple holds the by-ids procedure, the store procedure and the table they work on.
        For Each c In {("DataboxDeliveryInfoByIdsSp", "DataboxDeliveryInfoStoreSp", "databoxOutgoingMessages"),
                       ("DataboxDeliveryInfoByIdsSpIncommingMessages", "DataboxDeliveryInfoStoreSpIncommingMessage", "databoxIncomingMessages")}
            ' "<dmID><status digit>;…" with status 10 as 0; unknown messages are left out
            Dim byIds = Function(data As String) Rows(Sp(c.Item1, False, _box, data))
            ' "30014" is 3001 with status 4. "30025" names no row of this box, so only one row
            ' comes back.
            Dim asked = byIds("30014;30025").Single()
            Assert.Equal("3001", CStr(asked(0)))
            ' The second column names the table, and it is passed back to the store procedure.
            Assert.Equal(c.Item3, CStr(asked(1)))
            ' 4 is stored first, then 10, so the final row holds status 10.
            For Each status In {"4", "10"}
                Assert.Equal(SqlStmtStateEnum.OK, Sp(c.Item2, True, _box, "3001", asked(1), New Date(2024, 5, 2, 9, 0, 0), New Date(2024, 5, 2, 8, 0, 0), "SHA-256", New Byte() {9}, New Byte() {7},
                                                     status, New Byte() {5, 5}, "EV1: dodána|20240502 08:00:00.000").State)
                ' After each store, asking with the stored status digit ('4', then '0' for 10)
                ' returns nothing.
                Assert.Empty(byIds("3001" & status.Last()))
            Next
            ' Status 5 differs from the stored 10, so the message is asked for again.
            Assert.Single(byIds("30015"))
            ' Only the last store's status and events remain on the row.
            Assert.Equal(1, Sql("SELECT count(*) FROM " & c.Item3 & " WHERE DataBoxId = @p0 AND DeliveryInfo IS NOT NULL AND DeliveryInfoStatus = 10 AND Events LIKE N'EV1%'", _box))
        Next
    End Sub

    <Fact>
    Public Sub OutgoingMessagesAreStoredOnceAndTheirZfoSparesArchivedRows()
        ' The box id with its first letter swapped, unique per test.
        Dim rcp = "r" & _box.Substring(1)
        Dim k = Sp("DataboxKlientCreateIfNotFoundSp", True, rcp, CByte(1), "12345678", Nothing, Nothing, Nothing, "Firma s.r.o.", "Brno", "PO", Nothing, Nothing, Nothing, Nothing).ReturnedParams
        ' "dmID,dbIDRecipient;…": one row per pair, which the worker reads by position
        Dim getInfo = Function() Rows(Sp("DataboxOutgoingDownloadedMessagesGetInfoSp", False, _box, "4001," & rcp & ";4002,neznamy")).ToDictionary(Function(r) CStr(r(0)))
        Dim info = getInfo()
        Assert.Equal(2, info.Count)
        ' After the id come the stored flag (False), the client's two ids and the name the message
        ' is filed as.
        Assert.Equal(Of Object)({False, k(0).Value, k(1).Value, "Firma s.r.o."}, info("4001").Skip(1))
        ' The unknown recipient is not stored and has no client id.
        Assert.Equal(Of Object)({False, DBNull.Value}, info("4002").Skip(1).Take(2))
        ' 33 values; 4001 is stored twice (ticked again), the second time accepted with a new status
        Dim delivered = Today.AddHours(8)
        ' Each tuple holds the id, acceptance time, status, client id and found type. 4002 has no
        ' client, and the second 4001 entry is accepted with status 6.
        For Each m In {("4001", CType(Nothing, Date?), 4, k(0).Value, CByte(2)), ("4001", CType(delivered.AddHours(1), Date?), 6, k(0).Value, CByte(2)), ("4002", CType(Nothing, Date?), 4, Nothing, CByte(11))}
            ' IdKlientAdr is passed only when a client id is given.
            Assert.Equal(SqlStmtStateEnum.OK, Sp("DataboxOutgoingDownloadedMessageStoreSp", True, _box, m.Item1, m.Item2, delivered, m.Item3, Nothing, "Smlouva", Nothing, Nothing, Nothing, Nothing, Nothing,
                                                 True, rcp, "Firma s.r.o.", "Brno", Nothing, Nothing, Nothing, Nothing, _box, "Já", "Praha", Nothing, Nothing, Nothing, Nothing, Nothing,
                                                 m.Item4, If(m.Item4 Is Nothing, Nothing, k(1).Value), m.Item5, "Vlastník", "Vlastník").State)
        Next
        ' A single 4001 row with status 6 shows the second store updated the row instead of
        ' inserting another.
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOutgoingMessages WHERE DataBoxId = @p0 AND Id = N'4001' AND Status = 6", _box))
        ' The stored flag for 4001 has become True.
        Assert.Equal(Of Object)(True, getInfo()("4001")(1))
        ' The delivered messages as the ZFO worker makes them, filtered by stored ZFO and acceptance.
        Dim zfoInfo = Function(onlyWithoutZfo As Boolean, onlyAccepted As Boolean) Rows(_dbc.ExecuteSP("DataboxOutgoingDownloadedZfoGetInfoSp",
            SqlParamValue.CreateParams(_box, Today, Today.AddDays(1).AddSeconds(-1), onlyWithoutZfo, onlyAccepted), False, 120, _interOp)).Select(
            Function(rec) New DataObjects.OutgoingDownloadedMessage(IIf(IsDBNull(rec(0)), Nothing, rec(0)), IIf(IsDBNull(rec(1)), Nothing, rec(1)), IIf(IsDBNull(rec(2)), Nothing, rec(2)),
                                                                    rec(3), rec(4), IIf(IsDBNull(rec(5)), Nothing, rec(5)), rec(6), rec(7))).ToDictionary(Function(o) o.MsgId)
        Dim all = zfoInfo(False, False)
        Assert.Equal({"4001", "4002"}, all.Keys.OrderBy(Function(x) x))
        Assert.Equal("Firma s.r.o.", all("4001").ISKlientZaraditJako)
        ' Only 4001 has an acceptance time, so filtering by acceptance leaves 4001 alone.
        Assert.Equal({"4001"}, zfoInfo(False, True).Keys)
        ' The ZFO is stored, and left alone in an archived row unless overwriting is asked for.
        Dim zfoStore = Function(zfo As Byte(), overwrite As Boolean) Sp("DataboxOutgoingDownloadedZfoStoreSp", True, _box, "4001", CByte(ZfoPackStateEnum.BinaryNotPacked), zfo.Length, zfo, overwrite).State
        ' Only a row marked HasZfo = 1 is read.
        Dim zfoOf4001 = Function() CType(Sql("SELECT Zfo FROM databoxOutgoingMessages WHERE DataBoxId = @p0 AND Id = N'4001' AND HasZfo = 1", _box), Byte())
        Assert.Equal(SqlStmtStateEnum.OK, zfoStore({1, 2, 3}, False))
        ' With the ZFO of 4001 stored, the "without ZFO" filter lists only 4002.
        Assert.Equal({"4002"}, zfoInfo(True, False).Keys)
        ' Archived is set directly in SQL, since no procedure here sets it.
        Sql("UPDATE databoxOutgoingMessages SET Archived = 1 WHERE DataBoxId = @p0 AND Id = N'4001'", _box)
        Assert.Equal(SqlStmtStateEnum.OK, zfoStore({9}, False))
        ' Without overwriting, the archived row keeps {1, 2, 3}.
        Assert.Equal(New Byte() {1, 2, 3}, zfoOf4001())
        Assert.Equal(SqlStmtStateEnum.OK, zfoStore({9}, True))
        ' With overwriting, the archived row takes {9}.
        Assert.Equal(New Byte() {9}, zfoOf4001())
    End Sub

    <Fact>
    Public Sub SettingsRowAndAccountsAreLoadedAndStored()
        ' Reads the settings row and the accounts into _core.Config.
        _core.LoadConfig()
        ' the row the script seeds: the production ISDS and the encrypted empty proxy password
        Assert.Equal("https://ws1.mojedatovaschranka.cz", _core.Config.WS)
        Assert.Equal("", _core.Config.ProxyPwd)
        ' Edits go to a copy. StoreChanges takes the core and that copy, and LoadConfig then reads
        ' back what was written.
        Dim cp = _core.Config.GetCopy()
        cp.UseProxy = True : cp.ProxyServer = "127.0.0.1:3128" : cp.ProxyPwd = "tajné"
        cp.Accounts.Add(New ConfigAccount With {.DataBoxId = _box, .Owner = "Účetní", .UserName = "user1", .Pwd = "heslo", .IsOVM = True, .VoDZURL = "http://127.0.0.1:9/", .LimitProObycejneZpravy = 20000000, .OdesilatVODZ = True})
        _core.Config.StoreChanges(_core, cp)
        _core.LoadConfig()
        Assert.True(_core.Config.UseProxy)
        Assert.Equal("tajné", _core.Config.ProxyPwd)
        Dim a = _core.Config.Accounts.Single(Function(x) x.DataBoxId = _box)
        ' Disabled was not set on the new account, so False is expected.
        Assert.Equal(("Účetní", "user1", "heslo", True, False, "http://127.0.0.1:9/", 20000000L, True), (a.Owner, a.UserName, a.Pwd, a.IsOVM, a.Disabled, a.VoDZURL, a.LimitProObycejneZpravy, a.OdesilatVODZ))
        ' the settings back as seeded, the account changed, then removed
        cp = _core.Config.GetCopy()
        ' The settings row is shared by all tests, so it is put back as seeded.
        cp.UseProxy = False : cp.ProxyServer = Nothing : cp.ProxyPwd = ""
        cp.Accounts.Single(Function(x) x.DataBoxId = _box).Pwd = "nové"
        _core.Config.StoreChanges(_core, cp)
        _core.LoadConfig()
        Assert.Equal(("", False, "nové"), (_core.Config.ProxyPwd, _core.Config.UseProxy, _core.Config.Accounts.Single(Function(x) x.DataBoxId = _box).Pwd))
        cp = _core.Config.GetCopy()
        ' Removing the account from the copy and storing it deletes its row, as the last assert
        ' shows.
        cp.Accounts.Remove(cp.Accounts.Single(Function(x) x.DataBoxId = _box))
        _core.Config.StoreChanges(_core, cp)
        _core.LoadConfig()
        Assert.DoesNotContain(_core.Config.Accounts, Function(x) x.DataBoxId = _box)
    End Sub

    <Fact>
    Public Sub LoadingAndStoringSettingsReportTheLostConnection()
        ' The database takes the pool's first connection, then drops the next ones, as a server going away.
        Dim gate As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Dim inner, outer As Net.Sockets.TcpClient
        gate.Start()
        ' The first connection is piped both ways to the real server, and every later connection
        ' is accepted and closed at once.
        Task.Run(Sub()
                     inner = gate.AcceptTcpClient()
                     outer = New Net.Sockets.TcpClient("127.0.0.1", _db.Port)
                     ' CopyToAsync is not awaited, so both pipes keep running in the background.
                     inner.GetStream().CopyToAsync(outer.GetStream())
                     outer.GetStream().CopyToAsync(inner.GetStream())
                     Do : gate.AcceptTcpClient().Close() : Loop
                 End Sub)
        ' A core aimed at the gate using the "host,port" form.
        Dim core As New Core(StorageTypeEnum.dataConnector, "127.0.0.1," & CType(gate.LocalEndpoint, Net.IPEndPoint).Port, SqlServerFixture.JallevexDb, False, SqlServerFixture.User, SqlServerFixture.Password)
        Assert.Throws(Of Data.SqlClient.SqlException)(Sub() core.LoadConfig())
        ' A config built in memory, so StoreChanges runs without any load first.
        Dim cfg As New Config With {.WS = "http://127.0.0.1:1/", .ProxyPwd = ""}
        Dim cp = cfg.GetCopy()
        cp.WS = "http://127.0.0.1:2/"
        Assert.Throws(Of Data.SqlClient.SqlException)(Sub() cfg.StoreChanges(core, cp))
        ' an account added while the database was away is still written by the next save
        _core.LoadConfig()
        cp = _core.Config.GetCopy()
        cp.Accounts.Add(New ConfigAccount With {.DataBoxId = _box, .Owner = "Účetní", .Disabled = True, .Pwd = ""})
        Assert.Throws(Of Data.SqlClient.SqlException)(Sub() _core.Config.StoreChanges(core, cp))
        ' and when edited before that save
        cp = _core.Config.GetCopy() : cp.Accounts.Single(Function(x) x.DataBoxId = _box).Owner = "Pokladní"
        Assert.Throws(Of Data.SqlClient.SqlException)(Sub() _core.Config.StoreChanges(core, cp))
        ' The copy comes from _core.Config with no edits, so the account can only reach the table
        ' through what the failed saves left in _core.Config.
        _core.Config.StoreChanges(_core, _core.Config.GetCopy())
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxAccounts WHERE DataBoxId = @p0 AND Owner = N'Pokladní'", _box))
        ' Removes the account directly, since the accounts table is shared with other tests.
        Sql("DELETE FROM databoxAccounts WHERE DataBoxId = @p0", _box)
        ' Stops the gate and closes both piped clients.
        gate.Stop() : inner.Close() : outer.Close()
    End Sub

    <Fact>
    Public Sub OperationLogWritesItsRowAndEvents()
        ' The name includes the box id, so the row can be matched by its name.
        Dim log = OperationLog.CreateLog(_core, "Operace " & _box)
        Assert.True(log.WriteBegin("box=" & _box))
        Assert.True(log.OperationEventWrite(LoggerMsgTypeEnum.Warning, "pozor", Nothing))
        Assert.True(log.OperationEventWrite(LoggerMsgTypeEnum.Error, 77, "chyba", "text"))
        ' a procedure's error as the workers log it; DatabaseConnector itself logs it under operation 0
        Dim failed = Sp("DataboxDeliveryInfoStoreSp", True, _box, "1", "jinde", Nothing, Nothing, Nothing, Nothing, Nothing, "4", Nothing, Nothing)
        ' Written as an error with MsgId 50000, as checked below, which brings the error count to
        ' 2.
        Assert.True(log.OperationEventWrite("SP:DataboxDeliveryInfoStoreSp", failed))
        log.RowsAffected = 5
        Assert.True(log.WriteEnd("hotovo"))
        ' The counts are 1 warning, 2 errors (the explicit one and the procedure's) and 3 events.
        ' OpState 40 follows WriteEnd.
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOperations WHERE Id = @p0 AND OpName = @p1 AND StartParams = @p2 AND OpState = 40 AND EndMessage = N'hotovo' AND EndTime IS NOT NULL " &
                            "AND UsedTime IS NOT NULL AND RowsAffected = 5 AND WarningsCount = 1 AND ErrorCount = 2 AND EventsCount = 3", log.LogId, "Operace " & _box, "box=" & _box))
        Assert.Equal(3, Sql("SELECT count(*) FROM databoxOperationEvents WHERE OperationId = @p0", log.LogId))
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOperationEvents WHERE OperationId = @p0 AND MsgType = 40 AND MsgId = 50000 AND Msg = N'SP:DataboxDeliveryInfoStoreSp'", log.LogId))
        ' The connector's own entry sits under operation 0, and its text contains the procedure
        ' name and the box id.
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOperationEvents WHERE OperationId = 0 AND Msg LIKE @p0", "%DataboxDeliveryInfoStoreSp%" & _box & "%"))
    End Sub

    <Fact>
    Public Sub OperationStatusIsStoredInTheOperationLogTable()
        ' Passes the table name, message id, exception and ExternalId, all checked in the row
        ' below.
        DataBoxManager.StoreOperationStatus(_dbc, _box, "SendMessage", "0000", "Provedeno", "ref-1", "5001", "databoxOutgoingMessages", New InvalidOperationException("vnější", New Exception("vnitřní")), "17")
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOperationLog WHERE DataBoxId = @p0 AND TableName = N'databoxOutgoingMessages' AND MessageId = N'5001' AND Operation = N'SendMessage' " &
                            "AND StatusCode = N'0000' AND RefNumber = N'ref-1' AND ExternalId = N'17' AND Time IS NOT NULL", _box))
        ' the exception with its inner one below a dashed line
        Assert.Matches("(?s)vnější.*-----------.*vnitřní", CStr(Sql("SELECT Exception FROM databoxOperationLog WHERE DataBoxId = @p0", _box)))
        ' a status with no exception
        DataBoxManager.StoreOperationStatus(_dbc, _box, "SendMessage", "0000", "Provedeno", "ref-2", "5002", "databoxOutgoingMessages", Nothing, "18")
        ' A status stored with no exception leaves the Exception column NULL.
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOperationLog WHERE DataBoxId = @p0 AND MessageId = N'5002' AND Exception IS NULL", _box))
    End Sub
End Class
