' The main program's operations (send, receive, delivery infos, do all, outgoing messages and ZFO) as
' frmMain's buttons and frmOutgoingMessages run them, against the stand-ins of MainProgramFixture.
' A progress window left open after its run is closed from a timer, as its user would (Run).

<Xunit.Collection("MainProgram")>
Public Class OperationsJobsTests
    Private ReadOnly _f As MainProgramFixture
    ''' <summary>
    ''' Connection string for direct SQL checks, built from the Server value in the fixture's config
    ''' file and the login the server was started with.
    ''' </summary>
    Private ReadOnly _cs As String

    ''' <summary>Core from the config file; WS = the ISDS stand-in; accounts of its FO user (normal
    ''' messages up to 1000 bytes, larger ones as large messages) and PO user.</summary>
    Public Sub New(f As MainProgramFixture)
        _f = f
        _cs = "Data Source=" & XElement.Load(f.ConfigFile).Element("Server").Value & ";Initial Catalog=JallevexDS;User ID=ds;Password=Heslo.123"
        ' xUnit builds a new instance for each test, so each test restarts the core and resets
        ' both accounts.
        Assert.True(Jallevex.DataBox2.MultiBox.Program.StartCore(f.ConfigFile))
        SetAccounts("Heslo-FO-2031")
    End Sub

    ''' <summary>
    ''' foPwd lets a test give FoBox a wrong password; the rest is written the same way each time.
    ''' </summary>
    Private Sub SetAccounts(foPwd As String)
        Dim core = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance
        Dim cfg = core.Config.GetCopy()
        cfg.WS = _f.Isds.BaseUrl
        cfg.CertType = CertificateTypeEnum.None
        cfg.CertHash = Nothing
        cfg.Accounts.Clear()
        ' OdesilatVODZ and AutomatickyStahovatVODZ are switched on only for FoBox.
        cfg.Accounts.Add(New ConfigAccount With {.DataBoxId = IsdsFixture.FoBox, .Owner = "Jan Novák", .UserName = "jnovak01", .Pwd = foPwd, .VoDZURL = _f.Isds.BaseUrl & "/DS/vodz", .LimitProObycejneZpravy = 1000, .OdesilatVODZ = True, .AutomatickyStahovatVODZ = True})
        cfg.Accounts.Add(New ConfigAccount With {.DataBoxId = IsdsFixture.PoBox, .Owner = "Stavby Morava", .UserName = "stavby01", .Pwd = "Heslo-PO-2030", .VoDZURL = _f.Isds.BaseUrl & "/DS/vodz", .LimitProObycejneZpravy = 1000000})
        core.Config.StoreChanges(core, cfg)
    End Sub

    Private Function Sql(text As String, ParamArray values As Object()) As Object
        ' values are bound as @p0, @p1, … in the order given, and one scalar value comes back.
        Return SqlServerFixture.Scalar(_cs, text, values)
    End Function

    ''' <summary>An outbox item of the FO account for the PO box, with one file of the given size (none for 0); returns its ExternalId.</summary>
    Private Function Outbox(annotation As String, fileSize As Integer) As Integer
        ' scope_identity() in the same batch returns the new ExternalId, and CInt converts the
        ' numeric value it comes back as.
        Dim id = CInt(Sql("INSERT INTO databoxPodatelna (Owner, IDRecipient, Annotation, PersonalDelivery) VALUES (N'Jan Novák', @p0, @p1, 1); SELECT scope_identity()", IsdsFixture.PoBox, annotation))
        ' New Byte(fileSize - 1) {} is fileSize zero bytes. For example, 10 gives 10 bytes, under
        ' FoBox's 1000 limit, and 2000 gives 2000 bytes, over it; 0 adds no file row.
        If fileSize > 0 Then Sql("INSERT INTO databoxPodatelnaFiles (ExternalId, FileDescr, FileMetaType, MimeType, FileState, BinaryItem, FileOrgSize) VALUES (@p0, N'dopis.txt', N'main', N'text/plain', 0, @p1, @p2)", id, New Byte(fileSize - 1) {}, fileSize)
        Return id
    End Function

    ''' <summary>Runs act; presses Close in a progress window whose run has ended, and with pressStop, Stop as soon as it can.</summary>
    Private Shared Sub Run(act As Action, Optional pressStop As Boolean = False)
        ' A WinForms timer on the test's thread checks every 20 ms while the windows opened by act
        ' pump messages.
        Dim t As New Windows.Forms.Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               ' ToList copies OpenForms first, since a click may close a form
                               ' while the loop runs.
                               For Each p In Windows.Forms.Application.OpenForms.OfType(Of Jallevex.DataBox2.MultiBox.frmProgress)().ToList()
                                   ' Without pressStop the button is pressed only once its text
                                   ' reads "Zavřít"; with pressStop, as soon as it is enabled.
                                   If p.Visible AndAlso p.btnClose.Enabled AndAlso (pressStop OrElse p.btnClose.Text = "Zavřít") Then p.btnClose.PerformClick()
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Dispose()
        End Try
    End Sub

    Private Shared Sub Click(button As String, Optional pressStop As Boolean = False)
        Using main As New Jallevex.DataBox2.MultiBox.frmMain
            main.Show()
            main.DateTimePickerOdData.Value = Today.AddDays(-1)
            ' frmMain exposes each button as a non-public instance property, found here by name.
            ' With a wrong name, GetProperty returns Nothing and the call fails.
            Run(Sub() DirectCast(GetType(Jallevex.DataBox2.MultiBox.frmMain).GetProperty(button, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), Windows.Forms.Button).PerformClick(), pressStop)
        End Using
    End Sub

    Private Function Received(box As String) As List(Of String)
        Return ReceivedRecords(box).Select(Function(r) r.dmID).ToList()
    End Function

    Private Function ReceivedRecords(box As String) As List(Of ISDSServices.WSDM_Info.tRecord)
        ' The box's received messages from yesterday on, fetched straight from the service, with
        ' "-1" passed as it is.
        Return Operations.Info_GetListOfReceivedMessages(_f.Isds.Connect(box), Nothing, Today.AddDays(-1), Nothing, Nothing, "-1")
    End Function

    <Fact>
    Public Sub OutboxIsSentOneMessageAsALargeMessage()
        ' 10 bytes stays a normal message, while 2000 bytes exceeds FoBox's 1000 limit and goes as
        ' a large message.
        Dim small = Outbox("Malá", 10), large = Outbox("Velká", 2000)
        Click("sendButton")
        For Each ext In {small, large}
            Assert.Equal("OD", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", ext))
            ' The SendStav = 1 row holds the ISDS id given to the sent item.
            Dim id = CStr(Sql("SELECT Id FROM databoxOutgoingMessages WHERE ExternalId = @p0 AND SendStav = 1", ext))
            ' PersonalDelivery = 1 in the outbox must reach the recipient on both paths.
            Assert.True(ReceivedRecords(IsdsFixture.PoBox).Single(Function(r) r.dmID = id).dmPersonalDelivery, "personal delivery")
        Next
    End Sub

    <Fact>
    Public Sub OutboxMessageWithoutFilesIsMarkedAsFailed()
        Dim ext = Outbox("Bez příloh", 0)
        Click("sendButton")
        ' An item with no file is not sent; it is marked "EC" and its Message must contain the
        ' word checked.
        Assert.Equal("EC", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", ext))
        Assert.Contains("přílohy", CStr(Sql("SELECT Message FROM databoxPodatelna WHERE ExternalId = @p0", ext)))
    End Sub

    <Fact>
    Public Sub MessagesAreReceivedWithFilesAndSenderOnce()
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Faktura", "částka 100")
        Click("btnReceiveIncomingMessages")
        Assert.Equal("text.txt", Sql("SELECT f.FileDescr FROM databoxIncomingFiles f JOIN databoxIncomingMessages m ON m.MsgId = f.MsgId WHERE m.Id = @p0", id))
        Assert.Equal(IsdsFixture.PoBox, Sql("SELECT k.DataBoxId FROM databoxIncomingMessages m JOIN databoxKlient k ON k.IdKlient = m.IdKlient WHERE m.Id = @p0", id))
        ' A second receive must not store the same message again.
        Click("btnReceiveIncomingMessages")
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxIncomingMessages WHERE Id = @p0", id))
    End Sub

    <Fact>
    Public Sub DeliveryInfosOfSentMessagesAllAndChanges()
        Dim ext = Outbox("Doručenka", 10)
        Click("sendButton")
        Dim id = CStr(Sql("SELECT Id FROM databoxOutgoingMessages WHERE ExternalId = @p0", ext))
        Click("btnDeliveryInfo")
        ' The status after the first full run, read only from a row that has its delivery info
        ' stored.
        Dim before = CInt(Sql("SELECT DeliveryInfoStatus FROM databoxOutgoingMessages WHERE Id = @p0 AND DeliveryInfo IS NOT NULL", id))
        Dim ex As Exception = Nothing
        ' The recipient's signed download changes the message's state, and the changes run must
        ' pick that up.
        Operations.Operations_SignedMessageDownload(_f.Isds.Connect(IsdsFixture.PoBox), id, ex)
        Assert.Null(ex)
        Click("btnDeliveryInfoChanges")
        ' DeliveryInfoStatus must grow and a delivery time must be stored.
        Assert.True(CInt(Sql("SELECT DeliveryInfoStatus FROM databoxOutgoingMessages WHERE Id = @p0", id)) > before)
        Assert.NotNull(Sql("SELECT DeliveryTime FROM databoxOutgoingMessages WHERE Id = @p0", id))
    End Sub

    <Fact>
    Public Sub DeliveryInfosOfReceivedMessages()
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Upomínka", "zaplatit")
        Click("btnReceiveIncomingMessages")
        Click("btnDeliveryInfoIncoming")
        Assert.NotNull(Sql("SELECT Events FROM databoxIncomingMessages WHERE Id = @p0 AND DeliveryInfo IS NOT NULL", id))
    End Sub

    ''' <summary>Runs a worker without a window until it ends; returns the state it ended in.</summary>
    Private Shared Function EndState(create As Func(Of InterOpObject, IOperationWorker)) As WorkerWorkStateEnum
        ' Built around the program's core, with every other argument Nothing or False.
        Dim interOp As New InterOpObject(Jallevex.DataBox2.MultiBox.Program.DataBoxInstance, Nothing, Nothing, False, False, False, Nothing)
        Dim fEx As Exception = Nothing
        ' Start reports a failure to start in fEx. The run itself goes on, and WaitForEnd is
        ' signalled when it ends.
        create(interOp).Start(fEx)
        Assert.Null(fEx)
        ' Waits up to 60 s, so a run that never ends fails here instead of hanging.
        Assert.True(interOp.WaitForEnd.WaitOne(60000), "ended")
        Return interOp.State
    End Function

    <Fact>
    Public Sub FailedReceiveAndDeliveryInfoRunsAreNotReportedAsSuccess()
        ' With FoBox's password wrong, each of the four runs must end in some state other than
        ' CompleteOk.
        SetAccounts("Spatne-heslo")
        Dim box = IsdsFixture.FoBox, since As Date? = Today.AddDays(-1)
        For Each create In New Func(Of InterOpObject, IOperationWorker)() {
                Function(i) New Workers.IncomingDownloadMessages(i, box, since, Nothing, Nothing, "-1", True),
                Function(i) New Workers.DeliveryInfoOfAllIncommingMessages(i, box, since, Nothing, Nothing, "-1"),
                Function(i) New Workers.DeliveryInfoOfAllSentMessages(i, box, since, Nothing),
                Function(i) New Workers.DeliveryInfoOfChanges(i, box, since, Nothing)}
            Assert.NotEqual(WorkerWorkStateEnum.CompleteOk, EndState(create))
        Next
    End Sub

    <Fact>
    Public Sub ReceiveAndDeliveryInfoRunsCloseTheirDatabaseSessions()
        _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Přijatá", "text")
        _f.Isds.Send(IsdsFixture.FoBox, IsdsFixture.PoBox, "Odeslaná", "text")
        ' The session count of the core's DS pool must be the same before and after each button,
        ' so a run that leaves a session open fails under that button's name.
        Dim pool = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance.ConfigDB.PoolDS
        For Each button In {"btnReceiveIncomingMessages", "btnDeliveryInfoIncoming", "btnDeliveryInfo", "btnDeliveryInfoChanges"}
            Dim before = pool.CurrentSessionCount
            Click(button)
            Assert.True(before = pool.CurrentSessionCount, button)
        Next
    End Sub

    <Fact>
    Public Sub MessageWithoutFilesIsReceived()
        ' The envelope has no dmFiles, and the message is created straight on the service from
        ' PoBox.
        Dim input As New ISDSServices.WSDM_Operations.tMessageCreateInput With {
            .dmEnvelope = New ISDSServices.WSDM_Operations.tMessageCreateInputDmEnvelope With {.dbIDRecipient = IsdsFixture.FoBox, .dmAnnotation = "Bez souborů"}}
        Dim ex As Exception = Nothing
        Dim id = Operations.Operations_CreateMessage(_f.Isds.Connect(IsdsFixture.PoBox), input, ex)
        Assert.Null(ex)
        Click("btnReceiveIncomingMessages")
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxIncomingMessages WHERE Id = @p0", id))
    End Sub

    <Fact>
    Public Sub DoAllSendsReceivesAndStoresDeliveryInfos()
        Dim ext = Outbox("Vše", 10)
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Vše", "obsah")
        ' A single allButton run must both send the outbox item and store delivery info for the
        ' incoming message.
        Click("allButton")
        Assert.Equal("OD", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", ext))
        Assert.NotNull(Sql("SELECT DeliveryInfo FROM databoxIncomingMessages WHERE Id = @p0", id))
    End Sub

    ''' <summary>Searches in frmOutgoingMessages for the PO box from yesterday on; returns the rows found.</summary>
    Private Function Search(frm As Jallevex.DataBox2.MultiBox.frmOutgoingMessages) As List(Of DataObjects.OutgoingDownloadedMessage)
        DirectCast(frm.Controls.Find("cboDatabox", True)(0), Windows.Forms.ComboBox).SelectedValue = IsdsFixture.PoBox
        DirectCast(frm.Controls.Find("dtFromDate", True)(0), Windows.Forms.DateTimePicker).Value = Today.AddDays(-1)
        ' The search may open a progress window, which Run closes when it ends.
        Run(Sub() DirectCast(frm.Controls.Find("btnSearch", True)(0), Windows.Forms.Button).PerformClick())
        ' Copies the grid's BindingList, so later changes in the window do not alter the returned
        ' rows.
        Return DirectCast(frm.BindingSourceZpravy.DataSource, ComponentModel.BindingList(Of DataObjects.OutgoingDownloadedMessage)).ToList()
    End Function

    <Fact>
    Public Sub OutgoingMessagesAndTheirZfoAreFoundTickedAndStored()
        ' Sent from PoBox straight through the fixture, so the program's database does not hold it
        ' before the search.
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Mimo program", "text")
        Dim ex As Exception = Nothing
        Operations.Operations_SignedMessageDownload(_f.Isds.Connect(IsdsFixture.FoBox), id, ex)
        For Each type In {Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Message, Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Zfo}
            Using frm As New Jallevex.DataBox2.MultiBox.frmOutgoingMessages
                ' Each mode gets its own window, and the row found must come ticked for download
                ' in both.
                frm.Init(type)
                frm.Show()
                Dim row = Search(frm).Single(Function(r) r.MsgId = id)
                Assert.True(row.ChckDownload, type.ToString() & " ticked")
                Dim dgv = DirectCast(frm.Controls.Find("dgv", True)(0), Windows.Forms.DataGridView)
                Assert.Contains(dgv.Rows.Cast(Of Windows.Forms.DataGridViewRow)(), Function(r) id.Equals(r.Cells("colId").Value))
                Run(Sub() DirectCast(frm.Controls.Find("btnDownload", True)(0), Windows.Forms.Button).PerformClick())
                ' In Message mode, a new search must show the message as stored in the program's
                ' database.
                If type = Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Message Then Assert.True(Search(frm).Single(Function(r) r.MsgId = id).ISIsMessageIn, "stored")
            End Using
        Next
        ' After both modes there is exactly one row for the message under PoBox, with its ZFO
        ' stored.
        Assert.Equal(1, Sql("SELECT count(*) FROM databoxOutgoingMessages WHERE Id = @p0 AND DataBoxId = @p1 AND HasZfo = 1 AND Zfo IS NOT NULL", id, IsdsFixture.PoBox))

        ' The "Staženo" filter set before a search applies to the rows found; in Zfo mode it means "has its ZFO".
        Using frm As New Jallevex.DataBox2.MultiBox.frmOutgoingMessages
            frm.Init(Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Zfo)
            frm.Show()
            DirectCast(frm.Controls.Find("CheckBoxStazeno", True)(0), Windows.Forms.CheckBox).CheckState = Windows.Forms.CheckState.Checked
            Assert.Contains(Search(frm), Function(r) r.MsgId = id)
        End Using
    End Sub

    <Fact>
    Public Sub OutboxMessageWithAnXmlFileIsSent()
        Dim ext = Outbox("XML", 0)
        ' The only file has its content in XmlItem, with no BinaryItem or size.
        Sql("INSERT INTO databoxPodatelnaFiles (ExternalId, FileDescr, FileMetaType, MimeType, FileState, XmlItem) VALUES (@p0, N'data.xml', N'main', N'text/xml', 16, N'<data>1</data>')", ext)
        Click("sendButton")
        Assert.Equal("OD", Sql("SELECT Stav FROM databoxPodatelna WHERE ExternalId = @p0", ext))
    End Sub

    <Fact>
    Public Sub SearchOfSentMessagesWithAWrongIsdsPasswordEndsWithNothingFound()
        SetAccounts("Spatne-heslo")
        Using frm As New Jallevex.DataBox2.MultiBox.frmOutgoingMessages
            frm.Init(Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Message)
            frm.Show()
            DirectCast(frm.Controls.Find("cboDatabox", True)(0), Windows.Forms.ComboBox).SelectedValue = IsdsFixture.FoBox
            Run(Sub() DirectCast(frm.Controls.Find("btnSearch", True)(0), Windows.Forms.Button).PerformClick())
            ' The search found nothing, so Download stays disabled.
            Assert.False(DirectCast(frm.Controls.Find("btnDownload", True)(0), Windows.Forms.Button).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ZfoWhoseMessageLeftTheDatabaseMeanwhileEndsTheRunAsFailed()
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Smazaná", "text")
        ' The row is inserted directly so that the Zfo search lists the message as ticked.
        Sql("INSERT INTO databoxOutgoingMessages (DataBoxId, Id, IDRecipient, Status, DeliveryTime) VALUES (@p0, @p1, @p2, 1, @p3)", IsdsFixture.PoBox, id, IsdsFixture.FoBox, Now)
        Using frm As New Jallevex.DataBox2.MultiBox.frmOutgoingMessages
            frm.Init(Jallevex.DataBox2.MultiBox.ProcessDownloadTypeEnum.Zfo)
            frm.Show()
            Assert.True(Search(frm).Single(Function(r) r.MsgId = id).ChckDownload)
            ' Deleted between the search and the download, so storing the ZFO finds no row.
            Sql("DELETE FROM databoxOutgoingMessages WHERE Id = @p0", id)
            Run(Sub() DirectCast(frm.Controls.Find("btnDownload", True)(0), Windows.Forms.Button).PerformClick())
        End Using
        ' The failure is logged in databoxOperations under OutgoingZfoStore.
        Assert.NotEqual(Of Object)(0, Sql("SELECT count(*) FROM databoxOperations WHERE OpName = N'OutgoingZfoStore' AND EndMessage = N'Selhalo ukládání ZFO'"))
    End Sub

    <Fact>
    Public Sub WrongIsdsPasswordStoresNothingAndIsLogged()
        SetAccounts("Spatne-heslo")
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Heslo", "text")
        Click("btnReceiveIncomingMessages")
        ' With the wrong password nothing is stored, yet the run still appears in
        ' databoxOperations under IncomingMessages.
        Assert.Equal(0, Sql("SELECT count(*) FROM databoxIncomingMessages WHERE Id = @p0", id))
        Assert.NotEqual(Of Object)(0, Sql("SELECT count(*) FROM databoxOperations WHERE OpName = N'IncomingMessages' AND StartParams LIKE N'%fo2ab7c%' AND EndMessage LIKE N'%chybou ISDS%'"))
    End Sub

    <Fact>
    Public Sub StopDuringDoAllEndsTheRun()
        Dim id = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Stop", "text")
        ' Stop is pressed as soon as the progress window allows it, so the run must end before
        ' delivery info for the new message is stored.
        Click("allButton", pressStop:=True)
        Assert.Equal(0, Sql("SELECT count(*) FROM databoxIncomingMessages WHERE Id = @p0 AND DeliveryInfo IS NOT NULL", id))
    End Sub
End Class
