''' <summary>
''' Unit tests of core rules: merging an edited copy of the configuration into the original, writing
''' and reading back the database settings file, encryption and compression round trips, key
''' replacement in text templates, and serialization of message events. Each test builds its input
''' in memory and compares the result with fixed expected values. The settings-file test writes
''' beside the test binaries and reads the same path back, so that folder must be writable.
''' </summary>
Public Class CoreRulesTests

    <Fact>
    Public Sub MergeOfAChangedCopyMarksAddedChangedAndRemovedAccounts()
        Dim cfg As New Config With {.WS = "http://127.0.0.1:1/", .ProxyServer = "", .ProxyUser = "", .ProxyPwd = ""}
        For Each id In {"a1", "b1", "c1"}
            cfg.Accounts.Add(New ConfigAccount With {.DataBoxId = id, .Owner = "o-" & id, .UserName = "u", .Pwd = "p"})
        Next
        Dim copy = cfg.GetCopy()
        copy.WS = "http://127.0.0.1:2/"
        copy.Accounts(1).UserName = "u2"
        copy.Accounts.RemoveAt(2)
        copy.Accounts.Add(New ConfigAccount With {.DataBoxId = "d1", .Owner = "o-d1", .UserName = "u", .Pwd = "p"})

        ' 1 = settings row changed, 2 = accounts changed; states 0 kept, 1 insert, 2 update, 3 delete.
        Assert.Equal(3, cfg.Merge(copy))
        Assert.Equal("http://127.0.0.1:2/", cfg.WS)
        ' The removed account c1 stays in the list, marked for deletion rather than dropped, and
        ' the new d1 is appended after it.
        Assert.Equal(Of String)({"a1", "b1", "c1", "d1"}, cfg.Accounts.Select(Function(a) a.DataBoxId))
        Assert.Equal(Of Byte)({0, 2, 3, 1}, cfg.Accounts.Select(Function(a) a.State))
        Assert.Equal("u2", cfg.Accounts(1).UserName)
    End Sub

    <Fact>
    Public Sub DBConfigFileIsReadBackAsWritten()
        Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JallevexDS.config")
        ConfigDB.StoreDBConfig("127.0.0.1,14330", "JallevexDS", False, "ds", "tajne|heslo")
        ' The stored password must not appear as plain text anywhere in the written file.
        Assert.DoesNotContain("tajne", IO.File.ReadAllText(path))

        Dim loaded = ConfigDB.LoadDBConfig(path)
        Assert.Equal(Of Object)({"127.0.0.1,14330", "JallevexDS", False, "ds", "tajne|heslo"}, loaded.GetArray().Cast(Of Object)())
        ' The file holds no storage type: a loaded one must talk through DataConnector.
        Assert.Equal(StorageTypeEnum.dataConnector, loaded.StorageType)
        ' A path with no file behind it gives Nothing rather than an exception.
        Assert.Null(ConfigDB.LoadDBConfig(path & ".chybi"))
    End Sub

    <Fact>
    Public Sub EncryptionRoundTrip()
        Dim data = Text.Encoding.UTF8.GetBytes("Příliš žluťoučký kůň úpěl ďábelské ódy")
        ' Twice, as a settings load decrypts one password after another.
        For n = 1 To 2
            Dim newLen As Integer
            Dim enc = Fncs.DataEncrypt(data, 0, data.Length, newLen).ToArray()
            Assert.Equal(enc.Length, newLen)
            Assert.NotEqual(data, enc)
            Assert.Equal(data, Fncs.DataDecrypt(enc).ToArray())
        Next
        ' The returned stream is read from its start, as a stream is.
        Dim encLen As Integer
        Dim encStream = Fncs.DataEncrypt(data, 0, data.Length, encLen)
        Dim read(encLen - 1) As Byte
        Assert.Equal(encLen, encStream.Read(read, 0, encLen))
        Assert.Equal(data, Fncs.DataDecrypt(read).ToArray())
    End Sub

    <Fact>
    Public Sub CompressionRoundTrip()
        Dim data(299999) As Byte
        For i = 0 To data.Length - 1
            ' Each byte depends on its index, with an extra shift every thousand bytes, so the
            ' data repeats enough that compression must shrink it.
            data(i) = CByte((i * 7 + i \ 1000) Mod 251)
        Next
        Dim packed = Fncs.Compress(data, 0, data.Length)
        Assert.True(packed.Length < data.Length)
        ' Decompress receives the unpacked length as its last argument, and its output must match
        ' the input byte for byte.
        Assert.Equal(data, Fncs.Decompress(packed, 0, packed.Length, data.Length))
    End Sub

    <Fact>
    Public Sub FormatReplacesKeysInTurn()
        Dim pairs = {New Texts.KeyPair("ref", "<<id>>"), New Texts.KeyPair("id", "42"), New Texts.KeyPair("komu", Nothing)}
        ' Pairs are applied in order: ref first turns its key into <<id>>, then id replaces both
        ' occurrences with 42, and a key whose value is Nothing is shown as (neuvedeno).
        Assert.Equal("42 / (neuvedeno) / 42", Texts.Format("<<id>> / <<komu>> / <<ref>>", pairs))
        ' A key that has no pair stays in the text exactly as written.
        Assert.Equal("Dobrý den, Jan <<x>>", Texts.Format("Dobrý den, <<jmeno>> <<x>>", New Texts.KeyPair("jmeno", "Jan")))
    End Sub

    <Fact>
    Public Sub EventsAreSerializedAsDescriptionAndTime()
        Dim arr As New Services.ISDSServices.WSDM_Info.tEventsArray With {.dmEvent = {
            New Services.ISDSServices.WSDM_Info.tEvent With {.dmEventTime = New Date(2024, 3, 5, 7, 8, 9, 45), .dmEventDescr = "EV1: dodána"},
            New Services.ISDSServices.WSDM_Info.tEvent With {.dmEventDescr = "EV5: bez času"}}}
        ' Events are joined with semicolons, each written as its description, a bar, and its time
        ' in yyyyMMdd HH:mm:ss.fff form, so 45 milliseconds becomes .045; an event without a time
        ' leaves the part after the bar empty.
        Assert.Equal("EV1: dodána|20240305 07:08:09.045;EV5: bez času|", Fncs.GetSerializedEvents(arr))
        ' An array that holds no events gives Nothing rather than an empty string.
        Assert.Null(Fncs.GetSerializedEvents(New Services.ISDSServices.WSDM_Info.tEventsArray))
    End Sub

End Class
