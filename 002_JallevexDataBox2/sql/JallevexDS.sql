/*
  The database of the data-box back end (SQL Server, T-SQL). Run it once into an empty database,
  e.g. sqlcmd -S server -d database -f 65001 -i JallevexDS.sql (the file is UTF-8).

  Tables the code reads and writes itself:
    databoxSettings (one row), databoxAccounts, databoxOperations, databoxOperationEvents,
    databoxOperationLog.
  Tables kept for the stored procedures:
    databoxPodatelna, databoxPodatelnaFiles - the information system's outbox: messages waiting
      to be sent, with their files. Stav: 'PR' waiting to be sent, 'ZP' handed over for sending,
      'OD' sent, 'EC' error (Message holds the error text).
    databoxOutgoingMessages - sent messages (from the outbox or downloaded from ISDS), with their
      delivery info, events, ZFO and client link.
    databoxIncomingMessages, databoxIncomingFiles - received messages with their ZFO and files.
    databoxKlient, databoxKlientAdr - clients (found by their data box id) and their addresses.
    databoxNumbers - the numbers 0-99999, used to split the id lists that the callers send.

  The procedures return 0 on success. Errors are raised with severity 16 and return 16, so a call
  made in a transaction is rolled back.
*/

CREATE TABLE databoxSettings (
    WS nvarchar(255) NOT NULL,
    ISDbPrefix nvarchar(128) NULL,
    UseProxy bit NOT NULL DEFAULT 0,
    ProxyServer nvarchar(255) NULL,
    ProxyUser nvarchar(255) NULL,
    ProxyPwd varbinary(max) NOT NULL,
    CertificateType tinyint NOT NULL DEFAULT 0,
    CertificateHash nvarchar(40) NULL
)
GO

CREATE TABLE databoxAccounts (
    DataBoxId nvarchar(50) NOT NULL PRIMARY KEY,
    Owner nvarchar(100) NULL,
    Disabled bit NOT NULL,
    IsOVM bit NOT NULL,
    UserName nvarchar(255) NULL,
    Pwd varbinary(max) NOT NULL,
    DoVlastnichRukou bit NOT NULL,
    TestDS bit NOT NULL,
    VoDZURL nvarchar(255) NULL,
    LimitProObycejneZpravy bigint NOT NULL,
    OdesilatVODZ bit NOT NULL,
    AutomatickyStahovatVODZ bit NOT NULL
)
GO

CREATE TABLE databoxOperations (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OpName nvarchar(100) NOT NULL,
    StartTime datetime NOT NULL,
    StartParams nvarchar(max) NULL,
    OpState tinyint NULL,
    EndMessage nvarchar(max) NULL,
    EndTime datetime NULL,
    UsedTime int NULL,
    RowsAffected int NULL,
    WarningsCount int NULL,
    ErrorCount int NULL,
    EventsCount int NULL
)
GO

-- OperationId is 0 for events written without an operation row, so it has no foreign key.
CREATE TABLE databoxOperationEvents (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OperationId int NOT NULL,
    EventDate datetime NOT NULL,
    MsgType tinyint NOT NULL,
    MsgId int NOT NULL,
    Msg nvarchar(max) NULL,
    Ex nvarchar(max) NULL
)
GO

CREATE TABLE databoxOperationLog (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TableName nvarchar(255) NULL,
    MessageId nvarchar(255) NULL,
    Operation nvarchar(255) NULL,
    StatusCode nvarchar(255) NULL,
    StatusMessage nvarchar(max) NULL,
    RefNumber nvarchar(255) NULL,
    Time datetime NOT NULL,
    Exception nvarchar(max) NULL,
    ExternalId nvarchar(255) NULL,
    DataBoxId nvarchar(255) NULL
)
GO

CREATE TABLE databoxKlient (
    IdKlient int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DataBoxId nvarchar(50) NOT NULL,
    KlientType tinyint NOT NULL,
    IC nvarchar(50) NULL,
    FirstName nvarchar(255) NULL,
    LastName nvarchar(255) NULL,
    BirthDate datetime NULL,
    Name nvarchar(255) NULL,
    DbType nvarchar(50) NULL,
    ZaraditJako nvarchar(255) NULL,
    IdKlientAdr int NULL
)
GO

CREATE TABLE databoxKlientAdr (
    IdKlientAdr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdKlient int NOT NULL,
    Address nvarchar(1000) NULL
)
GO

-- FileOrgSize is the unpacked size of BinaryItem; FileState as ZfoPackStateEnum (0/2 raw,
-- 1 gzip packed, 16 XML text in XmlItem, 32/34 XML bytes, 33 gzip packed XML bytes).
CREATE TABLE databoxPodatelna (
    ExternalId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Owner nvarchar(100) NOT NULL,
    Stav nvarchar(2) NOT NULL DEFAULT N'PR',
    Message nvarchar(max) NULL,
    OperationId int NULL,
    MsgId int NULL,
    IdKlient int NULL,
    IdKlientAdr int NULL,
    IDRecipient nvarchar(50) NOT NULL,
    AllowSubstDelivery bit NULL,
    Annotation nvarchar(255) NULL,
    LegalTitleLaw nvarchar(50) NULL,
    LegalTitlePar nvarchar(50) NULL,
    LegalTitlePoint nvarchar(50) NULL,
    LegalTitleSect nvarchar(50) NULL,
    LegalTitleYear nvarchar(50) NULL,
    PersonalDelivery bit NULL,
    RecipientIdent nvarchar(255) NULL,
    RecipientOrgUnit nvarchar(255) NULL,
    RecipientOrgUnitNum nvarchar(50) NULL,
    RecipientRefNumber nvarchar(255) NULL,
    SenderIdent nvarchar(255) NULL,
    SenderOrgUnit nvarchar(255) NULL,
    SenderOrgUnitNum nvarchar(50) NULL,
    SenderRefNumber nvarchar(255) NULL,
    ToHands nvarchar(255) NULL,
    OVM bit NULL
)
GO

CREATE TABLE databoxPodatelnaFiles (
    FileId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ExternalId int NOT NULL,
    FileDescr nvarchar(255) NULL,
    FileGuid nvarchar(255) NULL,
    FileMetaType nvarchar(20) NULL,
    Format nvarchar(255) NULL,
    UpFileGuid nvarchar(255) NULL,
    MimeType nvarchar(255) NULL,
    FileState tinyint NOT NULL DEFAULT 0,
    BinaryItem varbinary(max) NULL,
    FileOrgSize int NOT NULL DEFAULT 0,
    XmlItem nvarchar(max) NULL
)
GO

CREATE TABLE databoxOutgoingMessages (
    MsgId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DataBoxId nvarchar(50) NOT NULL,
    Id nvarchar(50) NULL,
    ExternalId int NULL,
    SendStav tinyint NULL,
    ErrorMessage nvarchar(max) NULL,
    AcceptanceTime datetime NULL,
    DeliveryTime datetime NULL,
    Status int NULL,
    AllowSubstDelivery bit NULL,
    Annotation nvarchar(255) NULL,
    LegalTitleLaw nvarchar(50) NULL,
    LegalTitlePar nvarchar(50) NULL,
    LegalTitlePoint nvarchar(50) NULL,
    LegalTitleSect nvarchar(50) NULL,
    LegalTitleYear nvarchar(50) NULL,
    PersonalDelivery bit NULL,
    IDRecipient nvarchar(50) NOT NULL,
    Recipient nvarchar(255) NULL,
    RecipientAddress nvarchar(1000) NULL,
    RecipientIdent nvarchar(255) NULL,
    RecipientOrgUnit nvarchar(255) NULL,
    RecipientOrgUnitNum nvarchar(50) NULL,
    RecipientRefNumber nvarchar(255) NULL,
    IDSender nvarchar(50) NULL,
    Sender nvarchar(255) NULL,
    SenderAddress nvarchar(1000) NULL,
    SenderIdent nvarchar(255) NULL,
    SenderOrgUnit nvarchar(255) NULL,
    SenderOrgUnitNum nvarchar(50) NULL,
    SenderRefNumber nvarchar(255) NULL,
    ToHands nvarchar(255) NULL,
    OVM bit NULL,
    IdKlient int NULL,
    IdKlientAdr int NULL,
    KlientFoundType tinyint NULL,
    IdVlastnik nvarchar(100) NULL,
    IdUcet nvarchar(100) NULL,
    HashAlgorithm nvarchar(50) NULL,
    HashValue varbinary(max) NULL,
    QTimestamp varbinary(max) NULL,
    DeliveryInfo varbinary(max) NULL,
    DeliveryInfoStatus int NULL,
    Events nvarchar(max) NULL,
    Zfo varbinary(max) NULL,
    ZfoState tinyint NULL,
    ZfoOrgSize int NULL,
    HasZfo bit NOT NULL DEFAULT 0,
    Archived bit NOT NULL DEFAULT 0
)
GO

CREATE TABLE databoxIncomingMessages (
    MsgId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DataBoxId nvarchar(50) NOT NULL,
    Id nvarchar(50) NOT NULL,
    AcceptanceTime datetime NULL,
    DeliveryTime datetime NULL,
    DeliveryDate datetime NULL,
    MessageStatus tinyint NULL,
    HashAlgorithm nvarchar(50) NULL,
    Hash varbinary(max) NULL,
    QTimestamp varbinary(max) NULL,
    AttachmentSize int NULL,
    AllowSubstDelivery bit NULL,
    Annotation nvarchar(255) NULL,
    LegalTitleLaw nvarchar(50) NULL,
    LegalTitlePar nvarchar(50) NULL,
    LegalTitlePoint nvarchar(50) NULL,
    LegalTitleSect nvarchar(50) NULL,
    LegalTitleYear nvarchar(50) NULL,
    PersonalDelivery bit NULL,
    IDRecipient nvarchar(50) NULL,
    Recipient nvarchar(255) NULL,
    RecipientAddress nvarchar(1000) NULL,
    RecipientIdent nvarchar(255) NULL,
    RecipientOrgUnit nvarchar(255) NULL,
    RecipientOrgUnitNum nvarchar(50) NULL,
    RecipientRefNumber nvarchar(255) NULL,
    IDSender nvarchar(50) NULL,
    Sender nvarchar(255) NULL,
    SenderAddress nvarchar(1000) NULL,
    SenderIdent nvarchar(255) NULL,
    SenderOrgUnit nvarchar(255) NULL,
    SenderOrgUnitNum nvarchar(50) NULL,
    SenderRefNumber nvarchar(255) NULL,
    AmbiguousRecipient bit NULL,
    ToHands nvarchar(255) NULL,
    ZfoFileName nvarchar(255) NULL,
    Zfo varbinary(max) NULL,
    ZfoState tinyint NULL,
    ZfoOrgSize int NULL,
    IdKlient int NULL,
    IdKlientAdr int NULL,
    KlientFoundType tinyint NULL,
    IdVlastnik nvarchar(100) NULL,
    IdUcet nvarchar(100) NULL,
    DeliveryInfo varbinary(max) NULL,
    DeliveryInfoStatus tinyint NULL,
    Events nvarchar(max) NULL
)
GO

-- Same columns as the #incomingFiles table that the caller fills before
-- DataboxIncomingMessageStoreSp.
CREATE TABLE databoxIncomingFiles (
    FileId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MsgId int NOT NULL,
    FileDescr nvarchar(max) NULL,
    FileGuid nvarchar(max) NULL,
    FileMetaType nvarchar(max) NULL,
    Format nvarchar(max) NULL,
    MimeType nvarchar(max) NULL,
    UpFileGuid nvarchar(max) NULL,
    BinaryItem varbinary(max) NULL,
    XmlItem xml NULL,
    FileState tinyint NOT NULL,
    FileOrgSize int NULL,
    JeXml bit NOT NULL
)
GO

CREATE TABLE databoxNumbers (
    N int NOT NULL PRIMARY KEY
)
GO

INSERT INTO databoxNumbers (N) VALUES (0)
INSERT INTO databoxNumbers (N) VALUES (1)
INSERT INTO databoxNumbers (N) VALUES (2)
INSERT INTO databoxNumbers (N) VALUES (3)
INSERT INTO databoxNumbers (N) VALUES (4)
INSERT INTO databoxNumbers (N) VALUES (5)
INSERT INTO databoxNumbers (N) VALUES (6)
INSERT INTO databoxNumbers (N) VALUES (7)
INSERT INTO databoxNumbers (N) VALUES (8)
INSERT INTO databoxNumbers (N) VALUES (9)
INSERT INTO databoxNumbers (N)
SELECT a.N + 10 * b.N + 100 * c.N + 1000 * d.N + 10000 * e.N
FROM databoxNumbers a, databoxNumbers b, databoxNumbers c, databoxNumbers d, databoxNumbers e
WHERE a.N < 10 AND b.N < 10 AND c.N < 10 AND d.N < 10 AND e.N < 10
  AND a.N + 10 * b.N + 100 * c.N + 1000 * d.N + 10000 * e.N >= 10
GO

-- The production ISDS, no proxy, no certificate; ProxyPwd is the encrypted empty password.
INSERT INTO databoxSettings (WS, ISDbPrefix, UseProxy, ProxyServer, ProxyUser, ProxyPwd, CertificateType, CertificateHash)
VALUES (N'https://ws1.mojedatovaschranka.cz', NULL, 0, NULL, NULL,
        0xEE538DB44E354C08C4A899CB569345904D87552A43F58993944B81F6E98972DE7C1669AFB99DBCBCD1153669B23AD84CA02CE5FA29E410B9B15CE2A2CDA109BDD0D200B8129510F1091FBBDD191B9A7DEE72F997E46A2C7E61BC607337CC068A,
        0, NULL)
GO

/* ---------------------------------------------------------------------------------------------
   Sending: the outbox items of one owner are picked, each is copied into the outgoing messages
   and handed to the caller with its files, and the send result is written back.
   --------------------------------------------------------------------------------------------- */

-- Stamps the waiting outbox items of @Owner with the operation and returns their keys.
CREATE PROCEDURE DataboxSendMessagesPrepareSp
    @Owner nvarchar(100),
    @OperationId int
AS
BEGIN
    UPDATE databoxPodatelna SET OperationId = @OperationId
    WHERE Owner = @Owner AND Stav = N'PR'

    SELECT ExternalId FROM databoxPodatelna
    WHERE Owner = @Owner AND OperationId = @OperationId AND Stav = N'PR'
    ORDER BY ExternalId

    RETURN 0
END
GO

-- Copies one waiting outbox item into databoxOutgoingMessages (@MsgId = the new row) and returns
-- its envelope, then its files.
CREATE PROCEDURE DataboxSendMessagesStoreExecuteSp
    @DataBoxId nvarchar(50),
    @ExternalId int,
    @MsgId int OUTPUT
AS
BEGIN
    DECLARE @Stav nvarchar(2)
    DECLARE @FileCount int

    SET @MsgId = NULL
    SELECT @Stav = Stav FROM databoxPodatelna WHERE ExternalId = @ExternalId
    IF @Stav IS NULL
    BEGIN
        RAISERROR(N'Zpráva nebyla v podatelně nalezena.', 16, 1)
        RETURN 16
    END
    IF @Stav <> N'PR'
    BEGIN
        RAISERROR(N'Zpráva v podatelně nečeká na odeslání.', 16, 1)
        RETURN 16
    END
    SELECT @FileCount = count(*) FROM databoxPodatelnaFiles WHERE ExternalId = @ExternalId
    IF @FileCount = 0
    BEGIN
        RAISERROR(N'Zpráva v podatelně nemá žádné přílohy.', 16, 1)
        RETURN 16
    END

    INSERT INTO databoxOutgoingMessages (DataBoxId, ExternalId, IDRecipient, AllowSubstDelivery, Annotation,
        LegalTitleLaw, LegalTitlePar, LegalTitlePoint, LegalTitleSect, LegalTitleYear, PersonalDelivery,
        RecipientIdent, RecipientOrgUnit, RecipientOrgUnitNum, RecipientRefNumber,
        SenderIdent, SenderOrgUnit, SenderOrgUnitNum, SenderRefNumber, ToHands, OVM,
        IdKlient, IdKlientAdr, IdVlastnik, IdUcet)
    SELECT @DataBoxId, ExternalId, IDRecipient, AllowSubstDelivery, Annotation,
        LegalTitleLaw, LegalTitlePar, LegalTitlePoint, LegalTitleSect, LegalTitleYear, PersonalDelivery,
        RecipientIdent, RecipientOrgUnit, RecipientOrgUnitNum, RecipientRefNumber,
        SenderIdent, SenderOrgUnit, SenderOrgUnitNum, SenderRefNumber, ToHands, OVM,
        IdKlient, IdKlientAdr, Owner, Owner
    FROM databoxPodatelna WHERE ExternalId = @ExternalId
    SET @MsgId = scope_identity()

    UPDATE databoxPodatelna SET Stav = N'ZP', MsgId = @MsgId WHERE ExternalId = @ExternalId

    SELECT IDRecipient, AllowSubstDelivery, Annotation, LegalTitleLaw, LegalTitlePar, LegalTitlePoint,
        LegalTitleSect, LegalTitleYear, PersonalDelivery, RecipientIdent, RecipientOrgUnit,
        RecipientOrgUnitNum, RecipientRefNumber, SenderIdent, SenderOrgUnit, SenderOrgUnitNum,
        SenderRefNumber, ToHands, OVM
    FROM databoxPodatelna WHERE ExternalId = @ExternalId

    SELECT FileDescr, FileGuid, FileMetaType, Format, UpFileGuid, MimeType, FileState, BinaryItem,
        FileOrgSize, XmlItem
    FROM databoxPodatelnaFiles WHERE ExternalId = @ExternalId
    ORDER BY FileId

    RETURN 0
END
GO

-- Sets the state and message of an outbox item ('EC' with the error text when it failed).
CREATE PROCEDURE DataboxSendMessagesUpdatePodatelnaStavSp
    @ExternalId int,
    @Stav nvarchar(2),
    @Message nvarchar(max)
AS
BEGIN
    UPDATE databoxPodatelna SET Stav = @Stav, Message = @Message WHERE ExternalId = @ExternalId
    RETURN 0
END
GO

-- Writes the send result: @Id is the ISDS message id, @SendStav 1 sent / 0 failed.
CREATE PROCEDURE DataboxSendMessagesFinalizeSp
    @ExternalId int,
    @MsgId int,
    @Id nvarchar(50),
    @SendStav tinyint,
    @ErrorMessage nvarchar(max)
AS
BEGIN
    UPDATE databoxOutgoingMessages SET Id = @Id, SendStav = @SendStav, ErrorMessage = @ErrorMessage
    WHERE MsgId = @MsgId

    IF @SendStav = 1
        UPDATE databoxPodatelna SET Stav = N'OD', Message = NULL WHERE ExternalId = @ExternalId
    ELSE
        UPDATE databoxPodatelna SET Stav = N'EC', Message = @ErrorMessage WHERE ExternalId = @ExternalId

    RETURN 0
END
GO

/* ---------------------------------------------------------------------------------------------
   Clients
   --------------------------------------------------------------------------------------------- */

-- Finds the client of a data box, or creates it, and finds or adds the address. @FoundType is 2
-- when the client has been found or created, 4 when there is no data box id to find it by.
CREATE PROCEDURE DataboxKlientCreateIfNotFoundSp
    @DataBoxId nvarchar(50),
    @KlientType tinyint,
    @IC nvarchar(50),
    @FirstName nvarchar(255),
    @LastName nvarchar(255),
    @BirthDate datetime,
    @Name nvarchar(255),
    @Address nvarchar(1000),
    @DbType nvarchar(50),
    @IdKlient int OUTPUT,
    @IdKlientAdr int OUTPUT,
    @FoundType tinyint OUTPUT,
    @Info nvarchar(4000) OUTPUT
AS
BEGIN
    SET @IdKlient = NULL
    SET @IdKlientAdr = NULL
    SET @FoundType = 4
    SET @Info = NULL

    IF isnull(@DataBoxId, N'') = N''
        RETURN 0

    SELECT @IdKlient = IdKlient FROM databoxKlient WHERE DataBoxId = @DataBoxId
    IF @IdKlient IS NULL
    BEGIN
        INSERT INTO databoxKlient (DataBoxId, KlientType, IC, FirstName, LastName, BirthDate, Name, DbType, ZaraditJako)
        VALUES (@DataBoxId, @KlientType, @IC, @FirstName, @LastName, @BirthDate, @Name, @DbType, @Name)
        SET @IdKlient = scope_identity()
    END

    SELECT @IdKlientAdr = IdKlientAdr FROM databoxKlientAdr
    WHERE IdKlient = @IdKlient AND isnull(Address, N'') = isnull(@Address, N'')
    IF @IdKlientAdr IS NULL
    BEGIN
        INSERT INTO databoxKlientAdr (IdKlient, Address) VALUES (@IdKlient, @Address)
        SET @IdKlientAdr = scope_identity()
        UPDATE databoxKlient SET IdKlientAdr = @IdKlientAdr WHERE IdKlient = @IdKlient AND IdKlientAdr IS NULL
    END

    SET @FoundType = 2
    RETURN 0
END
GO

/* ---------------------------------------------------------------------------------------------
   Received messages. @Data lists "dmID,dbIDSender" items separated by ";".
   --------------------------------------------------------------------------------------------- */

-- One row for every message in @Data: its stored status (NULL = not stored yet) and the sender's
-- client.
CREATE PROCEDURE DataboxIncomingMessagesInfoByIdsSp
    @DataBoxId nvarchar(50),
    @Data nvarchar(max)
AS
BEGIN
    SET @Data = @Data + N';'

    SELECT i.MsgId, m.MessageStatus, N'databoxIncomingMessages' AS InDbTable, k.IdKlient, k.IdKlientAdr
    FROM (SELECT left(p.Item, charindex(N',', p.Item + N',') - 1) AS MsgId,
                 substring(p.Item, charindex(N',', p.Item + N',') + 1, 50) AS SenderId
          FROM (SELECT substring(@Data, n.N, charindex(N';', @Data, n.N) - n.N) AS Item
                FROM databoxNumbers n
                WHERE n.N >= 1 AND n.N < len(@Data)
                  AND (n.N = 1 OR substring(@Data, n.N - 1, 1) = N';')) p) i
    LEFT JOIN databoxIncomingMessages m ON m.DataBoxId = @DataBoxId AND m.Id = i.MsgId
    LEFT JOIN databoxKlient k ON k.DataBoxId = i.SenderId

    RETURN 0
END
GO

-- Stores (or refreshes) a received message with its ZFO and the files from #incomingFiles, which
-- the caller creates and fills in the same session.
CREATE PROCEDURE DataboxIncomingMessageStoreSp
    @DataBoxId nvarchar(50),
    @Id nvarchar(50),
    @MsgAcceptanceTime datetime,
    @MsgDeliveryTime datetime,
    @MsgMessageStatus int,
    @MsgHashAlgorithm nvarchar(50),
    @MsgHash varbinary(max),
    @MsgTimestamp varbinary(max),
    @MsgAttachmentSize int,
    @DmAllowSubstDelivery bit,
    @DmAnnotation nvarchar(255),
    @DmLegalTitleLaw nvarchar(50),
    @DmLegalTitlePar nvarchar(50),
    @DmLegalTitlePoint nvarchar(50),
    @DmLegalTitleSect nvarchar(50),
    @DmLegalTitleYear nvarchar(50),
    @DmPersonalDelivery bit,
    @DmIDRecipient nvarchar(50),
    @DmRecipient nvarchar(255),
    @DmRecipientAddress nvarchar(1000),
    @DmRecipientIdent nvarchar(255),
    @DmRecipientOrgUnit nvarchar(255),
    @DmRecipientOrgUnitNum nvarchar(50),
    @DmRecipientOrgRefNumber nvarchar(255),
    @DmIDSender nvarchar(50),
    @DmSender nvarchar(255),
    @DmSenderAddress nvarchar(1000),
    @DmSenderIdent nvarchar(255),
    @DmSenderOrgUnit nvarchar(255),
    @DmSenderOrgUnitNum nvarchar(50),
    @DmSenderOrgRefNumber nvarchar(255),
    @DmAmbiguousRecipient bit,
    @DmToHands nvarchar(255),
    @ZfoFileName nvarchar(255),
    @ZfoFileContent varbinary(max),
    @ZfoFileState tinyint,
    @ZfoOrgSize int,
    @IdKlient int,
    @IdKlientAdr int,
    @FoundType tinyint,
    @UseAcceptanceTime bit,
    @IdVlastnik nvarchar(100),
    @IdUcet nvarchar(100)
AS
BEGIN
    DECLARE @MsgId int
    DECLARE @DeliveryDate datetime

    -- The delivery date is the acceptance time where the account says so, else the delivery time.
    SET @DeliveryDate = @MsgDeliveryTime
    IF @UseAcceptanceTime = 1 AND @MsgAcceptanceTime IS NOT NULL
        SET @DeliveryDate = @MsgAcceptanceTime

    SELECT @MsgId = MsgId FROM databoxIncomingMessages WHERE DataBoxId = @DataBoxId AND Id = @Id
    IF @MsgId IS NULL
    BEGIN
        INSERT INTO databoxIncomingMessages (DataBoxId, Id, AcceptanceTime, DeliveryTime, DeliveryDate,
            MessageStatus, HashAlgorithm, Hash, QTimestamp, AttachmentSize, AllowSubstDelivery, Annotation,
            LegalTitleLaw, LegalTitlePar, LegalTitlePoint, LegalTitleSect, LegalTitleYear, PersonalDelivery,
            IDRecipient, Recipient, RecipientAddress, RecipientIdent, RecipientOrgUnit, RecipientOrgUnitNum,
            RecipientRefNumber, IDSender, Sender, SenderAddress, SenderIdent, SenderOrgUnit, SenderOrgUnitNum,
            SenderRefNumber, AmbiguousRecipient, ToHands, ZfoFileName, Zfo, ZfoState, ZfoOrgSize,
            IdKlient, IdKlientAdr, KlientFoundType, IdVlastnik, IdUcet)
        VALUES (@DataBoxId, @Id, @MsgAcceptanceTime, @MsgDeliveryTime, @DeliveryDate,
            @MsgMessageStatus, @MsgHashAlgorithm, @MsgHash, @MsgTimestamp, @MsgAttachmentSize, @DmAllowSubstDelivery, @DmAnnotation,
            @DmLegalTitleLaw, @DmLegalTitlePar, @DmLegalTitlePoint, @DmLegalTitleSect, @DmLegalTitleYear, @DmPersonalDelivery,
            @DmIDRecipient, @DmRecipient, @DmRecipientAddress, @DmRecipientIdent, @DmRecipientOrgUnit, @DmRecipientOrgUnitNum,
            @DmRecipientOrgRefNumber, @DmIDSender, @DmSender, @DmSenderAddress, @DmSenderIdent, @DmSenderOrgUnit, @DmSenderOrgUnitNum,
            @DmSenderOrgRefNumber, @DmAmbiguousRecipient, @DmToHands, @ZfoFileName, @ZfoFileContent, @ZfoFileState, @ZfoOrgSize,
            @IdKlient, @IdKlientAdr, @FoundType, @IdVlastnik, @IdUcet)
        SET @MsgId = scope_identity()
    END
    ELSE
    BEGIN
        UPDATE databoxIncomingMessages SET AcceptanceTime = @MsgAcceptanceTime, DeliveryTime = @MsgDeliveryTime,
            DeliveryDate = @DeliveryDate, MessageStatus = @MsgMessageStatus, HashAlgorithm = @MsgHashAlgorithm,
            Hash = @MsgHash, QTimestamp = @MsgTimestamp, AttachmentSize = @MsgAttachmentSize,
            AllowSubstDelivery = @DmAllowSubstDelivery, Annotation = @DmAnnotation,
            LegalTitleLaw = @DmLegalTitleLaw, LegalTitlePar = @DmLegalTitlePar, LegalTitlePoint = @DmLegalTitlePoint,
            LegalTitleSect = @DmLegalTitleSect, LegalTitleYear = @DmLegalTitleYear, PersonalDelivery = @DmPersonalDelivery,
            IDRecipient = @DmIDRecipient, Recipient = @DmRecipient, RecipientAddress = @DmRecipientAddress,
            RecipientIdent = @DmRecipientIdent, RecipientOrgUnit = @DmRecipientOrgUnit,
            RecipientOrgUnitNum = @DmRecipientOrgUnitNum, RecipientRefNumber = @DmRecipientOrgRefNumber,
            IDSender = @DmIDSender, Sender = @DmSender, SenderAddress = @DmSenderAddress,
            SenderIdent = @DmSenderIdent, SenderOrgUnit = @DmSenderOrgUnit, SenderOrgUnitNum = @DmSenderOrgUnitNum,
            SenderRefNumber = @DmSenderOrgRefNumber, AmbiguousRecipient = @DmAmbiguousRecipient, ToHands = @DmToHands,
            IdKlient = isnull(@IdKlient, IdKlient), IdKlientAdr = isnull(@IdKlientAdr, IdKlientAdr),
            KlientFoundType = @FoundType, IdVlastnik = @IdVlastnik, IdUcet = @IdUcet
        WHERE MsgId = @MsgId

        -- A message downloaded again without its signed form keeps the ZFO it has.
        IF @ZfoFileContent IS NOT NULL
            UPDATE databoxIncomingMessages SET ZfoFileName = @ZfoFileName, Zfo = @ZfoFileContent,
                ZfoState = @ZfoFileState, ZfoOrgSize = @ZfoOrgSize
            WHERE MsgId = @MsgId

        DELETE FROM databoxIncomingFiles WHERE MsgId = @MsgId
    END

    INSERT INTO databoxIncomingFiles (MsgId, FileDescr, FileGuid, FileMetaType, Format, MimeType, UpFileGuid,
        BinaryItem, XmlItem, FileState, FileOrgSize, JeXml)
    SELECT @MsgId, FileDescr, FileGuid, FileMetaType, Format, MimeType, UpFileGuid,
        BinaryItem, XmlItem, FileState, FileOrgSize, JeXml
    FROM #incomingFiles

    RETURN 0
END
GO

/* ---------------------------------------------------------------------------------------------
   Delivery infos. @Data lists "<dmID><status digit>" items separated by ";", status 10 as 0.
   The ById procedures return the known messages whose delivery info is missing or older than
   the reported status, with the table that holds them.
   --------------------------------------------------------------------------------------------- */

CREATE PROCEDURE DataboxDeliveryInfoByIdsSp
    @DataBoxId nvarchar(50),
    @Data nvarchar(max)
AS
BEGIN
    SET @Data = @Data + N';'

    SELECT m.Id, N'databoxOutgoingMessages' AS InDbTable
    FROM (SELECT left(p.Item, len(p.Item) - 1) AS MsgId, right(p.Item, 1) AS StatusDigit
          FROM (SELECT substring(@Data, n.N, charindex(N';', @Data, n.N) - n.N) AS Item
                FROM databoxNumbers n
                WHERE n.N >= 1 AND n.N < len(@Data)
                  AND (n.N = 1 OR substring(@Data, n.N - 1, 1) = N';')) p) i
    INNER JOIN databoxOutgoingMessages m ON m.DataBoxId = @DataBoxId AND m.Id = i.MsgId
    WHERE m.DeliveryInfo IS NULL OR m.DeliveryInfoStatus IS NULL
       OR right(CAST(m.DeliveryInfoStatus AS nvarchar(10)), 1) <> i.StatusDigit

    RETURN 0
END
GO

CREATE PROCEDURE DataboxDeliveryInfoStoreSp
    @DataBoxId nvarchar(50),
    @MsgId nvarchar(50),
    @InDbTable nvarchar(128),
    @AcceptanceTime datetime,
    @DeliveryTime datetime,
    @HashAlgorithm nvarchar(50),
    @HashValue varbinary(max),
    @QTimestamp varbinary(max),
    @MessageStatus int,
    @Signature varbinary(max),
    @Events nvarchar(max)
AS
BEGIN
    DECLARE @RowId int

    IF isnull(@InDbTable, N'') <> N'databoxOutgoingMessages'
    BEGIN
        RAISERROR(N'Doručenku odeslané zprávy nelze uložit do této tabulky.', 16, 1)
        RETURN 16
    END
    SELECT @RowId = MsgId FROM databoxOutgoingMessages WHERE DataBoxId = @DataBoxId AND Id = @MsgId
    IF @RowId IS NULL
    BEGIN
        RAISERROR(N'Odeslaná zpráva nebyla nalezena.', 16, 1)
        RETURN 16
    END

    UPDATE databoxOutgoingMessages SET AcceptanceTime = @AcceptanceTime, DeliveryTime = @DeliveryTime,
        HashAlgorithm = @HashAlgorithm, HashValue = @HashValue, QTimestamp = @QTimestamp,
        Status = @MessageStatus, DeliveryInfo = @Signature, DeliveryInfoStatus = @MessageStatus,
        Events = @Events
    WHERE MsgId = @RowId

    RETURN 0
END
GO

CREATE PROCEDURE DataboxDeliveryInfoByIdsSpIncommingMessages
    @DataBoxId nvarchar(50),
    @Data nvarchar(max)
AS
BEGIN
    SET @Data = @Data + N';'

    SELECT m.Id, N'databoxIncomingMessages' AS InDbTable
    FROM (SELECT left(p.Item, len(p.Item) - 1) AS MsgId, right(p.Item, 1) AS StatusDigit
          FROM (SELECT substring(@Data, n.N, charindex(N';', @Data, n.N) - n.N) AS Item
                FROM databoxNumbers n
                WHERE n.N >= 1 AND n.N < len(@Data)
                  AND (n.N = 1 OR substring(@Data, n.N - 1, 1) = N';')) p) i
    INNER JOIN databoxIncomingMessages m ON m.DataBoxId = @DataBoxId AND m.Id = i.MsgId
    WHERE m.DeliveryInfo IS NULL OR m.DeliveryInfoStatus IS NULL
       OR right(CAST(m.DeliveryInfoStatus AS nvarchar(10)), 1) <> i.StatusDigit

    RETURN 0
END
GO

CREATE PROCEDURE DataboxDeliveryInfoStoreSpIncommingMessage
    @DataBoxId nvarchar(50),
    @MsgId nvarchar(50),
    @InDbTable nvarchar(128),
    @AcceptanceTime datetime,
    @DeliveryTime datetime,
    @HashAlgorithm nvarchar(50),
    @HashValue varbinary(max),
    @QTimestamp varbinary(max),
    @MessageStatus int,
    @Signature varbinary(max),
    @Events nvarchar(max)
AS
BEGIN
    DECLARE @RowId int

    IF isnull(@InDbTable, N'') <> N'databoxIncomingMessages'
    BEGIN
        RAISERROR(N'Doručenku přijaté zprávy nelze uložit do této tabulky.', 16, 1)
        RETURN 16
    END
    SELECT @RowId = MsgId FROM databoxIncomingMessages WHERE DataBoxId = @DataBoxId AND Id = @MsgId
    IF @RowId IS NULL
    BEGIN
        RAISERROR(N'Přijatá zpráva nebyla nalezena.', 16, 1)
        RETURN 16
    END

    UPDATE databoxIncomingMessages SET AcceptanceTime = @AcceptanceTime, DeliveryTime = @DeliveryTime,
        HashAlgorithm = @HashAlgorithm, Hash = @HashValue, QTimestamp = @QTimestamp,
        MessageStatus = @MessageStatus, DeliveryInfo = @Signature, DeliveryInfoStatus = @MessageStatus,
        Events = @Events
    WHERE MsgId = @RowId

    RETURN 0
END
GO

/* ---------------------------------------------------------------------------------------------
   Sent messages downloaded from ISDS, and their ZFO. @Data lists "dmID,dbIDRecipient" items
   separated by ";".
   --------------------------------------------------------------------------------------------- */

-- One row for every message in @Data: whether it is stored already, and the recipient's client.
CREATE PROCEDURE DataboxOutgoingDownloadedMessagesGetInfoSp
    @DataBoxId nvarchar(50),
    @Data nvarchar(max)
AS
BEGIN
    SET @Data = @Data + N';'

    SELECT i.MsgId, CAST(CASE WHEN m.MsgId IS NULL THEN 0 ELSE 1 END AS bit) AS IsMessageIn,
        k.IdKlient, k.IdKlientAdr, k.ZaraditJako AS KlientZaraditJako
    FROM (SELECT left(p.Item, charindex(N',', p.Item + N',') - 1) AS MsgId,
                 substring(p.Item, charindex(N',', p.Item + N',') + 1, 50) AS RecipientId
          FROM (SELECT substring(@Data, n.N, charindex(N';', @Data, n.N) - n.N) AS Item
                FROM databoxNumbers n
                WHERE n.N >= 1 AND n.N < len(@Data)
                  AND (n.N = 1 OR substring(@Data, n.N - 1, 1) = N';')) p) i
    LEFT JOIN databoxOutgoingMessages m ON m.DataBoxId = @DataBoxId AND m.Id = i.MsgId
    LEFT JOIN databoxKlient k ON k.DataBoxId = i.RecipientId

    RETURN 0
END
GO

-- Stores a sent message listed by ISDS; a message stored already gets its times, status and
-- client refreshed.
CREATE PROCEDURE DataboxOutgoingDownloadedMessageStoreSp
    @DataBoxId nvarchar(50),
    @MsgId nvarchar(50),
    @AcceptanceTime datetime,
    @DeliveryTime datetime,
    @Status int,
    @AllowSubstDelivery bit,
    @Annotation nvarchar(255),
    @LegalTitleLaw nvarchar(50),
    @LegalTitlePar nvarchar(50),
    @LegalTitlePoint nvarchar(50),
    @LegalTitleSect nvarchar(50),
    @LegalTitleYear nvarchar(50),
    @PersonalDelivery bit,
    @IDRecipient nvarchar(50),
    @Recipient nvarchar(255),
    @RecipientAddress nvarchar(1000),
    @RecipientIdent nvarchar(255),
    @RecipientOrgUnit nvarchar(255),
    @RecipientOrgUnitNum nvarchar(50),
    @RecipientRefNumber nvarchar(255),
    @IDSender nvarchar(50),
    @Sender nvarchar(255),
    @SenderAddress nvarchar(1000),
    @SenderIdent nvarchar(255),
    @SenderOrgUnit nvarchar(255),
    @SenderOrgUnitNum nvarchar(50),
    @SenderRefNumber nvarchar(255),
    @ToHands nvarchar(255),
    @IdKlient int,
    @IdKlientAdr int,
    @KlientFoundType tinyint,
    @IdVlastnik nvarchar(100),
    @IdUcet nvarchar(100)
AS
BEGIN
    DECLARE @RowId int

    SELECT @RowId = MsgId FROM databoxOutgoingMessages WHERE DataBoxId = @DataBoxId AND Id = @MsgId
    IF @RowId IS NULL
        INSERT INTO databoxOutgoingMessages (DataBoxId, Id, AcceptanceTime, DeliveryTime, Status,
            AllowSubstDelivery, Annotation, LegalTitleLaw, LegalTitlePar, LegalTitlePoint, LegalTitleSect,
            LegalTitleYear, PersonalDelivery, IDRecipient, Recipient, RecipientAddress, RecipientIdent,
            RecipientOrgUnit, RecipientOrgUnitNum, RecipientRefNumber, IDSender, Sender, SenderAddress,
            SenderIdent, SenderOrgUnit, SenderOrgUnitNum, SenderRefNumber, ToHands,
            IdKlient, IdKlientAdr, KlientFoundType, IdVlastnik, IdUcet)
        VALUES (@DataBoxId, @MsgId, @AcceptanceTime, @DeliveryTime, @Status,
            @AllowSubstDelivery, @Annotation, @LegalTitleLaw, @LegalTitlePar, @LegalTitlePoint, @LegalTitleSect,
            @LegalTitleYear, @PersonalDelivery, @IDRecipient, @Recipient, @RecipientAddress, @RecipientIdent,
            @RecipientOrgUnit, @RecipientOrgUnitNum, @RecipientRefNumber, @IDSender, @Sender, @SenderAddress,
            @SenderIdent, @SenderOrgUnit, @SenderOrgUnitNum, @SenderRefNumber, @ToHands,
            @IdKlient, @IdKlientAdr, @KlientFoundType, @IdVlastnik, @IdUcet)
    ELSE
        UPDATE databoxOutgoingMessages SET AcceptanceTime = @AcceptanceTime, DeliveryTime = @DeliveryTime,
            Status = @Status, IdKlient = isnull(@IdKlient, IdKlient), IdKlientAdr = isnull(@IdKlientAdr, IdKlientAdr),
            KlientFoundType = @KlientFoundType
        WHERE MsgId = @RowId

    RETURN 0
END
GO

-- The box's sent messages delivered between the two dates, optionally only those without a
-- stored ZFO and/or only accepted ones.
CREATE PROCEDURE DataboxOutgoingDownloadedZfoGetInfoSp
    @DataBoxId nvarchar(50),
    @FromDeliveryDate datetime,
    @ToDeliveryDate datetime,
    @OnlyWithoutZfo bit,
    @OnlyAccepted bit
AS
BEGIN
    SELECT m.Id AS MsgId, m.AcceptanceTime, m.DeliveryTime, m.Status, m.IDRecipient AS RecipientId,
        k.ZaraditJako AS Recipient, m.HasZfo, m.Archived
    FROM databoxOutgoingMessages m
    LEFT JOIN databoxKlient k ON k.IdKlient = m.IdKlient
    WHERE m.DataBoxId = @DataBoxId AND m.Id IS NOT NULL AND m.Status IS NOT NULL
      AND m.DeliveryTime >= @FromDeliveryDate AND m.DeliveryTime <= @ToDeliveryDate
      AND (@OnlyWithoutZfo = 0 OR m.HasZfo = 0)
      AND (@OnlyAccepted = 0 OR m.AcceptanceTime IS NOT NULL)
    ORDER BY m.DeliveryTime

    RETURN 0
END
GO

-- Stores the signed ZFO of a sent message (@ZfoState 1 gzip packed, 2 not packed).
CREATE PROCEDURE DataboxOutgoingDownloadedZfoStoreSp
    @DataBoxId nvarchar(50),
    @MsgId nvarchar(50),
    @ZfoState tinyint,
    @ZfoOrgSize int,
    @Zfo varbinary(max),
    @OverwriteArchive bit
AS
BEGIN
    DECLARE @RowId int
    DECLARE @Archived bit

    SELECT @RowId = MsgId, @Archived = Archived FROM databoxOutgoingMessages WHERE DataBoxId = @DataBoxId AND Id = @MsgId
    IF @RowId IS NULL
    BEGIN
        RAISERROR(N'Odeslaná zpráva nebyla nalezena.', 16, 1)
        RETURN 16
    END
    IF @Archived = 1 AND @OverwriteArchive = 0
    BEGIN
        PRINT N'Zpráva je archivována, její ZFO nebylo přepsáno.'
        RETURN 0
    END

    UPDATE databoxOutgoingMessages SET Zfo = @Zfo, ZfoState = @ZfoState, ZfoOrgSize = @ZfoOrgSize, HasZfo = 1
    WHERE MsgId = @RowId

    RETURN 0
END
GO
