' Rules of the ISDS clients (004) that need no server: reading signed answers, and the address
' Connector gives each client.
Public Class ServicesTests

    ' Self-signed RSA key and certificate, made by openssl req -x509 and pkcs12 -export -legacy
    ' (password "test"), used only to sign test content.
    Private Const SignerPfx As String =
        "MIIGAQIBAzCCBccGCSqGSIb3DQEHAaCCBbgEggW0MIIFsDCCAq8GCSqGSIb3DQEHBqCCAqAwggKcAgEAMIIClQYJKoZIhvcN" &
        "AQcBMBwGCiqGSIb3DQEMAQYwDgQI5IKAvWwAcSUCAggAgIICaCDTRPsJ+ykrF0NTPset09kGkumJmXC5+rJVQCrd0raBNVGx" &
        "K+8JmTbXB53C1nzf4e00sy2EVR45sCmBga2/2crPWgK7y/sjaTDR7At95C3G92yvDxNys34jqjonXayZO8y7aJ1+YUYL2ev5" &
        "9tj5ViyKyiWzNxhQG2PYRGqdQ0R6Q0XKSZCzYx02/3n9bu5CTVEwSHW6hmqCU3IlNA6b3azRzH3dDb800EwI7pH0cAOEGHDA" &
        "dAyQEQCPnmpWCyQLFA0HWVuWj/IChsVZW3DQTNkTOHhqV3n5pGAO+AD4Ot1fhwEY7KgONyE18qdQNV3qEhspIukJ0uYbInMX" &
        "x1yGfveSBlUS63leJl/6ey1q8wFRm9VQ/eVuchQjUtqtxExPOEjXxlmvkBOuUTXHKkL4w44FdVBe9mmCBszY7YenS2ZL4qYQ" &
        "pte4ePDwMqC0GlsXB3Nw7ALIh1ZTLmQElEJgL0MxG+rN16ybZ4t+5Np6jdiI67Fd8JaA9Piyt22nFiSMCfea/zLxiEkz80D6" &
        "08T2dCSvlHNstjkqd6iCHsUYOF0ODpGt4rmYHwViNKivBoH1VMiGAasIRftjtuHgnZ5ikxrPGnovw/Zh0sLlSVrqvTLfXym+" &
        "y/Gc8Vm/RbGbw57PSBxIPKBEjePtTDAOQfjQZv4wsjz8H7GG8DKcVchn35It3viYf1TaY6y98W5ZB+I6xVkGyvDUg19hPVMi" &
        "NwYAQJmvrrtWPci3IJFJzW2WA/2WK5A8JuA5esKgVy8nl8/i9yLSwrVqqsomJabBtdhKx7YR/ikxI268JAlMBGZvNqx9rxTi" &
        "kWKwH1UwggL5BgkqhkiG9w0BBwGgggLqBIIC5jCCAuIwggLeBgsqhkiG9w0BDAoBAqCCAqYwggKiMBwGCiqGSIb3DQEMAQMw" &
        "DgQIx9e929oBeBICAggABIICgF0oCjku5Sha0HTr2AKd+OB3g3hIfnIo4Top7LuCP9rvvLP0aFbiPF7KnnzqnInWGR2E15/q" &
        "6kwsFbannUIlWbbNzwDYcNvRcbl+wirb6m2FdOPxdik82ywnAzLLoNVJW100mI9W2hXklKfoJlcr8LtoMMqhTS4GsU8rakZN" &
        "DmQyaNUeOaejOau6HHjcqbNFgtNRm9c5bc2+eehh7qERuxEUmGik7yk6kdFZB4XrtqirFNVmL5Wufgd8aottpOH24D9Lk1xu" &
        "NqScGo8hvyUIHJHGhCKmLQIX7Sz7jg5cpaztHJBM++TgvsKo5gk0KUspfNHZdUkcRRBXF4eA/Qfe3oi3PqVUjoL/A2eDKYmB" &
        "ahL84Ga0P7XvfcP3ofPysQUAjy01ghemHRlyGlclNV75tGT8cg5E22boimHdQBZaprJArjJg13IS3PkrNmlysl2Hmwt1q5zp" &
        "/bMmZykqWF+5QCgIHAKC7eaM6nFEwquqAFT2LNMBGb6ej5PfJFZ5MzxYq1WzrRgm7ltEMA+rdlFyQuCP0pO6vR60DhGKIusW" &
        "13RsSJntk4yrharRm8s062e/0LpbFg+omoG7I8Fh7FJ1vQQI6As2U/6pZS5w3gzF1XkqQDIcUcraBDQ9D2RhwO7NjnsM7Qxi" &
        "X8jvRKOOskZ1/zM30glXvb2HHbS+1by4H1DpK4kEdN0PfXevQhIUz9WR2ft1YytKxwlXTNA2DvBGUS/ra6B3x5V2kPvvyWaC" &
        "bMN7cuRbPrFAqBf0r9WbYj2H+HyqWNMRczjQSXDyIjv644FiiUSmuBOPed1dFO+HevIfuaFNDCHkadIMC2I2AR+oCk7YuG5x" &
        "N86STstJeS7DH04xJTAjBgkqhkiG9w0BCRUxFgQUhQ3z8xHm35BtQbboIwWakjxpOYQwMTAhMAkGBSsOAwIaBQAEFOr2sqzx" &
        "zkNkQFvtb5f41wCZikMtBAh1tXZRPpQO8QICCAA="

    ''' <summary>
    ''' Test double for IWSConnect that Connector reads. Only WS, TestDS and VODZURL can be set,
    ''' through the three Value properties. Credentials, timeout, user agent and box id are fixed,
    ''' and the other members keep their defaults (Nothing, False or 0).
    ''' </summary>
    Private Class Account
        Implements IWSConnect
        Public Property WSValue As String
        Public Property TestDSValue As Boolean
        Public Property VoDZValue As String
        Public ReadOnly Property WS As String Implements IWSConnect.WS
            Get
                Return WSValue
            End Get
        End Property
        Public ReadOnly Property TestDS As Boolean Implements IWSConnect.TestDS
            Get
                Return TestDSValue
            End Get
        End Property
        Public ReadOnly Property VODZURL As String Implements IWSConnect.VODZURL
            Get
                Return VoDZValue
            End Get
        End Property
        Public ReadOnly Property Certificate As X509Certificate Implements IWSConnect.Certificate
        Public ReadOnly Property Proxy As System.Net.WebProxy Implements IWSConnect.Proxy
        Public ReadOnly Property Credentials As New System.Net.NetworkCredential("user", "pwd") Implements IWSConnect.Credentials
        Public ReadOnly Property WSTimeout As Integer = 1000 Implements IWSConnect.WSTimeout
        Public ReadOnly Property UserAgent As String = "tests" Implements IWSConnect.UserAgent
        Public ReadOnly Property DataBoxId As String = "abc1234" Implements IWSConnect.DataBoxId
        Public ReadOnly Property Owner As String Implements IWSConnect.Owner
        Public ReadOnly Property AutomatickyStahovatVODZ As Boolean Implements IWSConnect.AutomatickyStahovatVODZ
        Public ReadOnly Property OdesilatVODZ As Boolean Implements IWSConnect.OdesilatVODZ
        Public ReadOnly Property LimitProObycejneZpravy As Long Implements IWSConnect.LimitProObycejneZpravy
    End Class

    ''' <summary>
    ''' Loads the PKCS#12 bundle with its password and signs the UTF-8 bytes of the XML with that
    ''' certificate. SignedCms built this way is not detached, so Encode returns the signature with
    ''' the XML embedded. This is the form the readers under test unpack. The certificate is loaded
    ''' again on each call.
    ''' </summary>
    Private Shared Function Sign(xml As String) As Byte()
        Dim cert As New X509Certificate2(Convert.FromBase64String(SignerPfx), "test", X509KeyStorageFlags.Exportable)
        Dim cms As New SignedCms(New ContentInfo(Encoding.UTF8.GetBytes(xml)))
        cms.ComputeSignature(New CmsSigner(cert))
        Return cms.Encode()
    End Function

    <Fact>
    Public Sub IncomingMessageIsReadFromSignedMessage()
        ' The XML follows a MessageDownloadResponse. Envelope fields sit in the q namespace and
        ' the message itself in the p namespace, so the reader must resolve both. The hash text is
        ' checked below against the bytes 1, 2, 3, and dmAcceptanceTime is written as an empty
        ' self-closing element.
        Dim zfo = Sign(
            "<q:MessageDownloadResponse xmlns:q=""http://isds.czechpoint.cz/v20/message"" xmlns:p=""http://isds.czechpoint.cz/v20"">" &
            "<q:dmReturnedMessage dmType=""V""><p:dmDm><p:dmID>4711</p:dmID><p:dbIDSender>snd1234</p:dbIDSender>" &
            "<p:dmSender>Sender s.r.o.</p:dmSender><p:dmAnnotation>Invoice</p:dmAnnotation><p:dmPersonalDelivery>true</p:dmPersonalDelivery>" &
            "<p:dmFiles><p:dmFile dmMimeType=""text/plain"" dmFileMetaType=""main"" dmFileDescr=""a.txt"">" &
            "<p:dmEncodedContent>" & Convert.ToBase64String(Encoding.UTF8.GetBytes("hello")) & "</p:dmEncodedContent></p:dmFile></p:dmFiles></p:dmDm>" &
            "<q:dmHash algorithm=""SHA-256"">AQID</q:dmHash><q:dmQTimestamp>BAU=</q:dmQTimestamp>" &
            "<q:dmDeliveryTime>2024-03-01T10:15:30</q:dmDeliveryTime><q:dmAcceptanceTime/>" &
            "<q:dmMessageStatus>4</q:dmMessageStatus><q:dmAttachmentSize>1</q:dmAttachmentSize></q:dmReturnedMessage></q:MessageDownloadResponse>")

        ' Only the signed bytes are given; the second argument is left as Nothing.
        Dim msg = IncomingMessage.GetIncomingMessageFromSignature(zfo, Nothing)

        Dim rm = msg.ReturnedMessage
        Assert.Equal("4711", rm.dmDm.dmID)
        Assert.Equal("Sender s.r.o.", rm.dmDm.dmSender)
        ' dmPersonalDelivery is nullable, so the text true must become a Boolean that has a value.
        Assert.True(rm.dmDm.dmPersonalDelivery.Value)
        Dim f = Assert.Single(rm.dmDm.dmFiles)
        Assert.Equal("a.txt", f.dmFileDescr)
        Assert.Equal(ISDSServices.WSDM_Operations.tFilesArrayDmFileDmFileMetaType.main, f.dmFileMetaType)
        ' Item holds the decoded bytes of dmEncodedContent, so the base64 of "hello" written into
        ' the XML reads back as "hello".
        Assert.Equal("hello", Encoding.UTF8.GetString(CType(f.Item, Byte())))
        Assert.Equal("SHA-256", rm.dmHash.algorithm)
        Assert.Equal(New Byte() {1, 2, 3}, rm.dmHash.Value)
        ' A time with no offset is expected back with the same wall-clock fields.
        Assert.Equal(New Date(2024, 3, 1, 10, 15, 30), rm.dmDeliveryTime.Value)
        ' An empty element must give a nullable with no value, not a parse error.
        Assert.False(rm.dmAcceptanceTime.HasValue)
        Assert.Equal("4", rm.dmMessageStatus)
        Assert.Equal("V", rm.dmType)
        ' Signature must be the exact signed bytes passed in, not a re-encoding.
        Assert.Equal(zfo, msg.Signature)
    End Sub

    <Fact>
    Public Sub DeliveryInfoIsReadFromSignedDeliveryInfo()
        ' The delivery time here carries .457 seconds, yet it is asserted equal to the
        ' whole-second Date. The fractional part is therefore expected to be dropped.
        ' dmAcceptanceTime uses the open-and-close empty form, which must also read as no value.
        Dim signed = Sign(
            "<q:GetDeliveryInfoResponse xmlns:q=""http://isds.czechpoint.cz/v20/delivery""><q:dmDelivery>" &
            "<q:dmHash algorithm=""SHA-256"">AQID</q:dmHash><q:dmQTimestamp>BAU=</q:dmQTimestamp>" &
            "<q:dmDeliveryTime>2024-03-01T10:15:30.457</q:dmDeliveryTime><q:dmAcceptanceTime></q:dmAcceptanceTime>" &
            "<q:dmMessageStatus>5</q:dmMessageStatus><q:dmEvents>" &
            "<q:dmEvent><q:dmEventTime>2024-03-01T10:15:30</q:dmEventTime><q:dmEventDescr>EV1: delivered</q:dmEventDescr></q:dmEvent>" &
            "</q:dmEvents></q:dmDelivery></q:GetDeliveryInfoResponse>")

        ' Given the signed bytes as they would be stored, DeliveryInfoCreateFromDB must return the
        ' parsed fields together with those bytes.
        Dim di = Test.DeliveryInfoCreateFromDB(signed)

        Assert.Equal("5", di.MessageStatus)
        Assert.Equal(New Date(2024, 3, 1, 10, 15, 30), di.DeliveryTime.Value)
        Assert.False(di.AcceptanceTime.HasValue)
        Assert.Equal("SHA-256", di.HashAlgorithm)
        ' The one dmEvent element must come back as exactly one event with its description intact.
        Assert.Equal("EV1: delivered", Assert.Single(di.Events.dmEvent).dmEventDescr)
        Assert.Equal(signed, di.Signature)
    End Sub

    <Fact>
    Public Sub ClientsTakeTheirAddressFromWS()
        ' WS is a host root ending in a slash. Each client is expected to append its own path to
        ' it. VODZURL is given as a full address and is expected to be used unchanged.
        Dim c As New Connector(New Account With {.WSValue = "http://127.0.0.1:8081/", .VoDZValue = "http://127.0.0.1:8082/DS/vodz"})

        ' Each CallWS method is called with True and returns a client whose Url can be read
        ' without any server being contacted.
        Assert.Equal("http://127.0.0.1:8081/DS/dx", c.CallWSInfo(True).Url)
        Assert.Equal("http://127.0.0.1:8081/DS/dz", c.CallWSOperations(True).Url)
        Assert.Equal("http://127.0.0.1:8081/DS/df", c.CallWSSearch(True).Url)
        Assert.Equal("http://127.0.0.1:8082/DS/vodz", c.CallWSVoDZ(True).Url)
    End Sub

    <Fact>
    Public Sub WithoutWSTestDSPicksTheTestHosts()
        ' WS stays Nothing, so the host must come from TestDS: True gives the test host and False
        ' the production host. The DS path suffixes are the same as when WS is set.
        Dim test As New Connector(New Account With {.TestDSValue = True})
        Dim prod As New Connector(New Account With {.TestDSValue = False})

        Assert.Equal("https://ws1.czebox.cz/DS/dz", test.CallWSOperations(True).Url)
        Assert.Equal("https://ws1.czebox.cz/DS/df", test.CallWSSearch(True).Url)
        Assert.Equal("https://ws1.mojedatovaschranka.cz/DS/dx", prod.CallWSInfo(True).Url)
    End Sub

    <Fact>
    Public Sub ClientsStayConnectedAfterConnect()
        ' Nothing listens at this address. Connected is still expected to be True after the
        ' clients are made.
        Dim c As New Connector(New Account With {.WSValue = "http://127.0.0.1:8081/"})

        Assert.True(c.CallWSInfo(True).Connected)
        Assert.True(c.CallWSSearch(True).Connected)
    End Sub

End Class
