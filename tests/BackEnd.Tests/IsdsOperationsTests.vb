' The Operations calls that no window uses, through the ISDS stand-in (IsdsFixture).
Public Class IsdsOperationsTests
    Implements Xunit.IClassFixture(Of IsdsFixture)

    ''' <summary>
    ''' xUnit builds one IsdsFixture for the whole class and hands it to each test's constructor, so
    ''' messages sent by one test stay on the service; each test looks only at the id it sent
    ''' itself, or at a fixed foreign id.
    ''' </summary>
    Private ReadOnly _isds As IsdsFixture

    Public Sub New(isds As IsdsFixture)
        _isds = isds
    End Sub

    <Xunit.Fact>
    Public Sub UnsignedDeliveryInfoTellsTheSenderTheMessageWasDelivered()
        ' Send returns the new message's id. It goes from FoBox to PoBox and nobody downloads it,
        ' so the sender should see it delivered but not accepted.
        Dim id = _isds.Send(IsdsFixture.FoBox, IsdsFixture.PoBox, "Dotaz", "Dobrý den")
        Dim ex As Exception = Nothing
        ' False asks for the unsigned info. A service error lands in ex, as shown below, so ex is
        ' checked before the result is used.
        Dim info = Jallevex.DataBox2.Services.Operations.Info_GetDeliveryInfo(_isds.Connect(IsdsFixture.FoBox), id, False, ex)
        Xunit.Assert.Null(ex)
        Xunit.Assert.Equal("4", info.MessageStatus)
        Xunit.Assert.True(info.DeliveryTime.HasValue)
        Xunit.Assert.False(info.AcceptanceTime.HasValue)
        Xunit.Assert.Equal(2, info.Events.dmEvent.Length)

        ' an id the box may not see: the answer is kept, the ISDS status goes to fEx
        info = Jallevex.DataBox2.Services.Operations.Info_GetDeliveryInfo(_isds.Connect(IsdsFixture.FoBox), "1", False, ex)
        ' A result object comes back even on refusal, so a caller has to look at ex rather than
        ' test the result for Nothing.
        Xunit.Assert.NotNull(info)
        Xunit.Assert.Equal("1219", Xunit.Assert.IsType(Of Jallevex.DataBox2.Services.ISDSException)(ex).StatusCode)
    End Sub

    <Xunit.Fact>
    Public Sub SetMessageAsReceivedMarksItReadForTheSender()
        Dim id = _isds.Send(IsdsFixture.FoBox, IsdsFixture.PoBox, "Faktura", "1000 Kč")
        Dim ex As Exception = Nothing
        ' Marking goes through the recipient's (PoBox) connection, and the returned status carries
        ' the service's answer.
        Dim status = Jallevex.DataBox2.Services.Operations.Info_SetMessageAsReceived(_isds.Connect(IsdsFixture.PoBox), id, False, ex)
        Xunit.Assert.Null(ex)
        Xunit.Assert.Equal("0000", status.dmStatusCode)
        Dim sent = Jallevex.DataBox2.Services.Operations.Info_GetListOfSentMessages(_isds.Connect(IsdsFixture.FoBox), Nothing, Date.Today, Date.Today)
        ' Single fails if today's sent list holds the id zero times or several times.
        Xunit.Assert.Equal("7", sent.Single(Function(r) r.dmID = id).dmMessageStatus)

        ' only the recipient may mark it: the sender gets the service's refusal as the result, not in fEx
        status = Jallevex.DataBox2.Services.Operations.Info_SetMessageAsReceived(_isds.Connect(IsdsFixture.FoBox), id, False, ex)
        Xunit.Assert.Null(ex)
        ' Any code other than "0000" passes, so the test does not fix which refusal code is used.
        Xunit.Assert.NotEqual("0000", status.dmStatusCode)
    End Sub

    <Xunit.Fact>
    Public Sub MessageDownloadGivesTheRecipientEnvelopeAndFiles()
        Dim id = _isds.Send(IsdsFixture.FoBox, IsdsFixture.PoBox, "Smlouva", "Text smlouvy")
        Dim ex As Exception = Nothing
        Dim msg = Jallevex.DataBox2.Services.Operations.Operations_MessageDownload(_isds.Connect(IsdsFixture.PoBox), id, ex)
        Xunit.Assert.Null(ex)
        Xunit.Assert.Equal("Smlouva", msg.dmDm.dmAnnotation)
        Xunit.Assert.Equal(IsdsFixture.FoBox, msg.dmDm.dbIDSender)
        Xunit.Assert.Equal("Text smlouvy", Text.Encoding.UTF8.GetString(CType(msg.dmDm.dmFiles.Single().Item, Byte())))
        ' Unlike the first test, the recipient's download leaves an acceptance time on the
        ' message.
        Xunit.Assert.True(msg.dmAcceptanceTime.HasValue)
    End Sub

    <Xunit.Fact>
    Public Sub StoredSignedDeliveryInfoIsReadAgain()
        ' Here PoBox sends, so the signed download by FoBox below is made as the recipient, before
        ' the sender reads its info.
        Dim id = _isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Výzva", "Text výzvy")
        Dim ex As Exception = Nothing
        Jallevex.DataBox2.Services.Operations.Operations_SignedMessageDownload(_isds.Connect(IsdsFixture.FoBox), id, ex)
        ' True requests the signed form. Its Signature bytes are parsed again below without
        ' another service call.
        Dim stored As Byte() = Jallevex.DataBox2.Services.Operations.Info_GetDeliveryInfo(_isds.Connect(IsdsFixture.PoBox), id, True, ex).Signature
        Xunit.Assert.Null(ex)

        Dim info = Jallevex.DataBox2.Services.Test.DeliveryInfoCreateFromDB(stored)
        Xunit.Assert.Equal("6", info.MessageStatus)
        Xunit.Assert.True(info.AcceptanceTime.HasValue)
        ' Checking the last event's prefix catches a parse that loses or reorders events.
        Xunit.Assert.StartsWith("EV1:", info.Events.dmEvent.Last().dmEventDescr)
    End Sub

    <Xunit.Fact>
    Public Sub SignedDeliveryInfoGivesWhatTheUnsignedOneGives()
        Dim id = _isds.Send(IsdsFixture.FoBox, IsdsFixture.PoBox, "Oznámení", "Text oznámení")
        Dim ex As Exception = Nothing
        Dim plain = Jallevex.DataBox2.Services.Operations.Info_GetDeliveryInfo(_isds.Connect(IsdsFixture.FoBox), id, False, ex)
        Xunit.Assert.Null(ex)
        Dim signed = Jallevex.DataBox2.Services.Operations.Info_GetDeliveryInfo(_isds.Connect(IsdsFixture.FoBox), id, True, ex)
        Xunit.Assert.Null(ex)

        ' Both forms must carry the same hash and qualified timestamp, and each must include its
        ' Dm part.
        Xunit.Assert.Equal(plain.HashValue, signed.HashValue)
        Xunit.Assert.Equal(plain.QTimestamp, signed.QTimestamp)
        Xunit.Assert.NotNull(plain.Dm)
        Xunit.Assert.NotNull(signed.Dm)
    End Sub
End Class
