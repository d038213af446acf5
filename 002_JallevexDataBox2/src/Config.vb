' Holds the data-box settings and account list from the databoxSettings and databoxAccounts
' tables, and writes edits back. LoadSettings builds a Config from the first settings row and
' every account row. A caller edits a detached copy from GetCopy and passes it to StoreChanges on
' the stored instance. StoreChanges calls Merge to copy differences in and mark what changed, then
' runs the matching update, insert and delete statements. Passwords are kept both as plain text
' and as encrypted bytes, and setting either property fills the other. After loading and after
' storing, ConfigRunningValues.UpdateFromConfig receives the config.
Imports DataConnector.DataConnector
Public Class Config

    ''' <summary>
    ''' Account rows in load order. Merge appends new ones and StoreChanges removes those marked for
    ''' deletion, so accounts marked for deletion stay here until a save completes.
    ''' </summary>
    Private _accounts As New System.ComponentModel.BindingList(Of ConfigAccount)
    ''' <summary>
    ''' Is 0 when the settings match the database and 2 once Merge has copied in a changed setting.
    ''' Only StoreChanges resets it, after writing the settings row.
    ''' </summary>
    Private _state As Byte
    Private _pwd As String
    ''' <summary>
    ''' Encrypted form of the padded proxy password, which is the value written to the ProxyPwd
    ''' column.
    ''' </summary>
    Private _pwdCrypted As Byte()
    Private _proxy As Net.WebProxy

    Public ReadOnly Property Accounts As System.ComponentModel.BindingList(Of ConfigAccount)
        Get
            Return _accounts
        End Get
    End Property

    ''' <summary>
    ''' Set on configs built by GetCopy. While True, both proxy password setters store only what
    ''' they are given and skip encryption or decryption.
    ''' </summary>
    Friend Property IsCopy As Boolean
    Public Property WS As String
    Public Property UseProxy As Boolean
    Public Property ProxyServer As String
    Public Property ProxyUser As String
    Public Property ISDbPrefix As String
    Public Property CertType As CertificateTypeEnum
    Public Property CertHash As String
    Public Property ProxyPwd As String
        Get
            Return _pwd
        End Get
        Set(value As String)
            _pwd = value
            If IsCopy Then Return
            If value Is Nothing Then value = ""
            ' Pads the password with "|" plus tildes up to 47 characters, so "abc" becomes
            ' "abc|" and 43 tildes, or 94 UTF-16 bytes to encrypt. A longer value keeps one
            ' tilde, so the "|~" marker is still found.
            Dim s = value + "|" + New String("~", Math.Max(1, 46 - value.Length))
            ' UTF-16 little-endian bytes, two per character, which ProxyPwdCrypted decodes with
            ' the same encoding.
            Dim b = System.Text.Encoding.Unicode.GetBytes(s)
            Dim encLen As Integer
            ' The full contents of the returned stream become the stored bytes.
            _pwdCrypted = Fncs.DataEncrypt(b, 0, b.Length, encLen).ToArray
        End Set
    End Property
    Friend Property ProxyPwdCrypted As Byte()
        Get
            Return _pwdCrypted
        End Get
        Set(value As Byte())
            _pwdCrypted = value
            If IsCopy Then Return
            ' Reverses the ProxyPwd setter: it decrypts, decodes UTF-16 and keeps everything
            ' before the first "|~", dropping the padding.
            Dim ms = Fncs.DataDecrypt(value)
            Dim s = System.Text.Encoding.Unicode.GetString(ms.ToArray)
            Dim i = s.IndexOf("|~")
            ' Bytes that decrypt without the marker are rejected, so such a ProxyPwd column makes
            ' LoadSettings throw.
            If i = -1 Then Throw New ArgumentException("Invalid password chars.")
            _pwd = s.Substring(0, i)
        End Set
    End Property


    ''' <summary>
    ''' Reads both tables through one connector and maps columns by their position in the SELECT
    ''' lists. It returns a config with _state 0 and every account at State 0. Indexing row 0 needs
    ''' at least one settings row, and any further settings rows are ignored.
    ''' </summary>
    Friend Shared Function LoadSettings(dbConnector As DatabaseConnector) As Config
        Dim settingsRows = CType(
            dbConnector.ExecuteSelect("SELECT WS, ISDbPrefix, UseProxy, ProxyServer, ProxyUser, ProxyPwd, CertificateType, CertificateHash " +
                                       "FROM databoxSettings"), Results.StmtResult
            ).Results(0).Data
        Dim accountRows = CType(
            dbConnector.ExecuteSelect("SELECT DataBoxId, Owner, Disabled, IsOVM, UserName, Pwd, DoVlastnichRukou, TestDS, VoDZURL, " +
                                    "LimitProObycejneZpravy, OdesilatVODZ, AutomatickyStahovatVODZ FROM databoxAccounts"), Results.StmtResult
            ).Results(0).Data
        Dim cfg As New Config
        cfg.WS = CType(settingsRows(0)(0), String)
        ' A DBNull column becomes Nothing, so the string properties never hold DBNull.
        cfg.ISDbPrefix = IIf(IsDBNull(settingsRows(0)(1)), Nothing, settingsRows(0)(1))
        cfg.UseProxy = CType(settingsRows(0)(2), Boolean)
        cfg.ProxyServer = IIf(IsDBNull(settingsRows(0)(3)), Nothing, settingsRows(0)(3))
        cfg.ProxyUser = IIf(IsDBNull(settingsRows(0)(4)), Nothing, settingsRows(0)(4))
        ' Goes through the ProxyPwdCrypted setter, so the plain ProxyPwd is filled here as well.
        cfg.ProxyPwdCrypted = IIf(IsDBNull(settingsRows(0)(5)), Nothing, settingsRows(0)(5))
        cfg.CertType = CType(settingsRows(0)(6), CertificateTypeEnum)
        cfg.CertHash = IIf(IsDBNull(settingsRows(0)(7)), Nothing, settingsRows(0)(7))

        For Each r In accountRows
            Dim a As New ConfigAccount
            a.DataBoxId = r(0).ToString
            a.Owner = r(1).ToString
            a.Disabled = r(2)
            a.IsOVM = r(3)
            a.UserName = r(4).ToString
            ' Decrypts at once through the PwdCrypted setter, filling Pwd. A value without the
            ' "|~" marker aborts the whole load with ArgumentException.
            a.PwdCrypted = r(5)
            a.DoVlastnichRukou = r(6)
            a.TestDS = r(7)
            a.VoDZURL = r(8).ToString
            a.LimitProObycejneZpravy = r(9)
            a.OdesilatVODZ = r(10)
            a.AutomatickyStahovatVODZ = r(11)
            cfg.Accounts.Add(a)
        Next
        ' Neither the property setters nor Accounts.Add touch _state, so this restates a fresh
        ' config's starting value.
        cfg._state = 0

        ConfigRunningValues.UpdateFromConfig(cfg)

        Return cfg
    End Function

    ''' <summary>
    ''' Builds a detached, editable copy. Settings and account fields are copied value by value,
    ''' states start at 0 and IsCopy marks both levels, so edits to the copy leave this instance
    ''' unchanged until StoreChanges merges them.
    ''' </summary>
    Public Function GetCopy() As Config
        Dim c As New Config

        c.CertHash = CertHash
        c.CertType = CertType
        c.ISDbPrefix = ISDbPrefix
        c.ProxyPwd = ProxyPwd
        c.ProxyServer = ProxyServer
        c.ProxyUser = ProxyUser
        c.UseProxy = UseProxy
        c.WS = WS
        c.IsCopy = True
        c._state = 0
        For Each a In _accounts
            ' Passing Pwd rather than PwdCrypted runs encryption again, so the copy's PwdCrypted
            ' is computed afresh from the plain password.
            c._accounts.Add(New ConfigAccount With {
                .DataBoxId = a.DataBoxId,
                .Owner = a.Owner,
                .Disabled = a.Disabled,
                .IsOVM = a.IsOVM,
                .Pwd = a.Pwd,
                .UserName = a.UserName,
                .State = 0,
                .IsCopy = True,
                .DoVlastnichRukou = a.DoVlastnichRukou,
                .TestDS = a.TestDS,
                .VoDZURL = a.VoDZURL,
                .AutomatickyStahovatVODZ = a.AutomatickyStahovatVODZ,
                .OdesilatVODZ = a.OdesilatVODZ,
                .LimitProObycejneZpravy = a.LimitProObycejneZpravy
            })
        Next
        Return c
    End Function

    ''' <summary>
    ''' Copies every difference from the edited config into this stored one and returns bit flags.
    ''' Bit 1 means a settings field changed or _state was already 2; bit 2 means an account needs
    ''' an insert, update or delete. For example, changing only WS gives 1, adding one account gives
    ''' 2, both give 3, and 0 means nothing to write.
    ''' </summary>
    Friend Function Merge(config As Config) As Integer
        Dim found, result As Boolean

        Merge = 0
        If Not Equals(WS, config.WS) Then WS = config.WS : _state = 2
        If Not Equals(ISDbPrefix, config.ISDbPrefix) Then ISDbPrefix = config.ISDbPrefix : _state = 2
        If Not Equals(CertType, config.CertType) Then CertType = config.CertType : _state = 2
        If Not Equals(CertHash, config.CertHash) Then CertHash = config.CertHash : _state = 2
        If Not Equals(UseProxy, config.UseProxy) Then UseProxy = config.UseProxy : _state = 2
        ' Only this side's Nothing is read as "", so a stored Nothing against an edited "" counts
        ' as unchanged, while a stored "" against an edited Nothing counts as a change.
        If Not Equals(IIf(ProxyServer Is Nothing, "", ProxyServer), config.ProxyServer) Then ProxyServer = config.ProxyServer : _state = 2
        If Not Equals(IIf(ProxyUser Is Nothing, "", ProxyUser), config.ProxyUser) Then ProxyUser = config.ProxyUser : _state = 2
        ' Assigning ProxyPwd encrypts again unless IsCopy is set, which keeps ProxyPwdCrypted in
        ' step for StoreChanges.
        If Not Equals(IIf(ProxyPwd Is Nothing, "", ProxyPwd), config.ProxyPwd) Then ProxyPwd = config.ProxyPwd : _state = 2

        ' Account states are 0 unchanged, 1 insert, 2 update and 3 delete. Like _state, an insert
        ' or update stays set until StoreChanges has written it.
        For Each a In _accounts
            found = False
            ' This pass matches accounts on DataBoxId alone, so a changed Owner is treated as an
            ' update of the same account.
            For Each b In config.Accounts
                If a.DataBoxId = b.DataBoxId Then
                    found = True
                    ' Or, not OrElse, so every comparison runs; any single difference causes all
                    ' fields to be copied.
                    If Not Equals(a.Owner, b.Owner) Or
                    a.Disabled <> b.Disabled Or
                    a.IsOVM <> b.IsOVM Or
                    Not Equals(a.UserName, b.UserName) Or
                    Not Equals(a.Pwd, b.Pwd) Or
                    Not Equals(a.DoVlastnichRukou, b.DoVlastnichRukou) Or
                    Not Equals(a.TestDS, b.TestDS) Or
                    Not Equals(a.VoDZURL, b.VoDZURL) Or
                    Not Equals(a.OdesilatVODZ, b.OdesilatVODZ) Or
                    Not Equals(a.AutomatickyStahovatVODZ, b.AutomatickyStahovatVODZ) Or
                    Not Equals(a.LimitProObycejneZpravy, b.LimitProObycejneZpravy) Then
                        a.Owner = b.Owner
                        a.Disabled = b.Disabled
                        a.IsOVM = b.IsOVM
                        a.UserName = b.UserName
                        a.Pwd = b.Pwd
                        a.DoVlastnichRukou = b.DoVlastnichRukou
                        a.TestDS = b.TestDS
                        a.VoDZURL = b.VoDZURL
                        a.OdesilatVODZ = b.OdesilatVODZ
                        a.AutomatickyStahovatVODZ = b.AutomatickyStahovatVODZ
                        a.LimitProObycejneZpravy = b.LimitProObycejneZpravy
                        ' An insert that a failed save left pending stays an insert.
                        If a.State <> 1 Then a.State = 2
                        result = True
                    Else
                        ' An insert or update that a failed save left pending is written again.
                        If a.State = 1 Or a.State = 2 Then result = True Else a.State = 0
                    End If
                    Exit For
                End If
            Next
            ' Accounts missing from the edited list are only marked here. They stay in _accounts
            ' until StoreChanges deletes the row and removes them.
            If Not found Then : a.State = 3 : result = True : End If
        Next

        ' This pass runs after the first, which has already copied changed owners, so matching on
        ' both DataBoxId and Owner still finds accounts whose owner was edited. Anything unmatched
        ' is appended with State 1.
        For Each b In config.Accounts
            found = False
            For Each a In _accounts
                If a.DataBoxId = b.DataBoxId And a.Owner = b.Owner Then found = True : Exit For
            Next
            If Not found Then
                _accounts.Add(New ConfigAccount With {
                    .DataBoxId = b.DataBoxId,
                    .Owner = b.Owner,
                    .Disabled = b.Disabled,
                    .IsOVM = b.IsOVM,
                    .UserName = b.UserName,
                    .Pwd = b.Pwd,
                    .State = 1,
                    .DoVlastnichRukou = b.DoVlastnichRukou,
                    .TestDS = b.TestDS,
                    .VoDZURL = b.VoDZURL,
                    .AutomatickyStahovatVODZ = b.AutomatickyStahovatVODZ,
                    .OdesilatVODZ = b.OdesilatVODZ,
                    .LimitProObycejneZpravy = b.LimitProObycejneZpravy
                })
                result = True
            End If
        Next

        If _state = 2 Then Merge = Merge Or 1
        If result Then Merge = Merge Or 2
    End Function

    ''' <summary>
    ''' Merges newConfig into this instance and writes only what Merge flagged, opening a connection
    ''' only when there is something to store. Each flag is reset right after its statement, so if a
    ''' statement throws, the remaining flags survive and the next call writes them again.
    ''' </summary>
    Public Sub StoreChanges(core As Core, newConfig As Config)
        Dim changes As Integer
        Dim fields As New List(Of String)
        Dim vals As New List(Of Object)
        Dim ex As Exception = Nothing

        changes = Merge(newConfig)
        If changes = 0 Then Return
        Dim dbConnector As New DatabaseConnector(core)
        ' Connect reports failure through ex instead of throwing, so it is rethrown here before
        ' any write.
        dbConnector.Connect(ex)
        If ex IsNot Nothing Then Throw ex
        If (changes And 1) <> 0 Then
            ' Writes all eight settings columns with no condition list. The encrypted password is
            ' stored, not the plain one.
            dbConnector.RawUpdate("databoxSettings",
                                  New SqlParam() {
                                      New SqlParam("WS", WS),
                                      New SqlParam("ISDbPrefix", ISDbPrefix),
                                      New SqlParam("UseProxy", UseProxy),
                                      New SqlParam("ProxyServer", ProxyServer),
                                      New SqlParam("ProxyUser", ProxyUser),
                                      New SqlParam("ProxyPwd", ProxyPwdCrypted),
                                      New SqlParam("CertificateType", CByte(CertType)),
                                      New SqlParam("CertificateHash", CertHash)
                                  },
                                  Nothing
            )
            _state = 0
        End If

        If (changes And 2) <> 0 Then
            ' Runs backwards because Case 3 removes accounts from _accounts inside the loop. Going
            ' down from the last index keeps the positions still to visit valid, where a forward
            ' loop would skip the item after each removal.
            For i = _accounts.Count - 1 To 0 Step -1
                Dim a = _accounts(i)
                Select Case a.State
                    Case 1
                        dbConnector.RawInsert("databoxAccounts",
                                              New SqlParam() {
                                                  New SqlParam("DataBoxId", a.DataBoxId),
                                                  New SqlParam("Owner", a.Owner),
                                                  New SqlParam("Disabled", a.Disabled),
                                                  New SqlParam("IsOVM", a.IsOVM),
                                                  New SqlParam("UserName", a.UserName),
                                                  New SqlParam("Pwd", a.PwdCrypted),
                                                  New SqlParam("DoVlastnichRukou", a.DoVlastnichRukou),
                                                  New SqlParam("TestDS", a.TestDS),
                                                  New SqlParam("VoDZURL", a.VoDZURL),
                                                  New SqlParam("AutomatickyStahovatVODZ", a.AutomatickyStahovatVODZ),
                                                  New SqlParam("LimitProObycejneZpravy", a.LimitProObycejneZpravy),
                                                  New SqlParam("OdesilatVODZ", a.OdesilatVODZ)
                                              }
                                            )
                        a.State = 0

                    Case 2
                        ' Updates by DataBoxId only, matching how the first pass of Merge pairs
                        ' accounts.
                        dbConnector.RawUpdate("databoxAccounts",
                                                  New SqlParam() {
                                                      New SqlParam("Owner", a.Owner),
                                                      New SqlParam("Disabled", a.Disabled),
                                                      New SqlParam("IsOVM", a.IsOVM),
                                                      New SqlParam("UserName", a.UserName),
                                                      New SqlParam("Pwd", a.PwdCrypted),
                                                      New SqlParam("DoVlastnichRukou", a.DoVlastnichRukou),
                                                      New SqlParam("TestDS", a.TestDS),
                                                      New SqlParam("VoDZURL", a.VoDZURL),
                                                      New SqlParam("AutomatickyStahovatVODZ", a.AutomatickyStahovatVODZ),
                                                      New SqlParam("LimitProObycejneZpravy", a.LimitProObycejneZpravy),
                                                      New SqlParam("OdesilatVODZ", a.OdesilatVODZ)
                                                  },
                                                  New SqlParam() {
                                                      New SqlParam("DataBoxId", a.DataBoxId)
                                                  }
                                                )
                        a.State = 0
                    Case 3
                        dbConnector.RawDelete("databoxAccounts",
                                              New SqlParam() {
                                                  New SqlParam("DataBoxId", a.DataBoxId)
                                              }
                                             )
                        ' Removed only after the delete statement returns, so a failed delete
                        ' leaves the account marked 3 for the next save.
                        _accounts.Remove(a)

                End Select
            Next
        End If
        dbConnector.Close()
        dbConnector = Nothing

        If changes <> 0 Then
            ' Passes this merged instance rather than newConfig, so the values handed on are the
            ' ones that were written.
            ConfigRunningValues.UpdateFromConfig(Me)
        End If
    End Sub
End Class

''' <summary>
''' One databoxAccounts row as an editable object. Merge sets its State flag and StoreChanges clears
''' it, and its password uses the same padded, encrypted scheme as Config's proxy password.
''' </summary>
Public Class ConfigAccount
    Private _pwd As String
    Private _pwdCrypted As Byte()

    ''' <summary>
    ''' Holds one of the values listed in Merge. GetCopy sets it to 0, Merge sets 1, 2 or 3, and
    ''' StoreChanges sets it back to 0 after a successful insert or update.
    ''' </summary>
    Friend Property State As Byte
    ''' <summary>
    ''' Set on accounts made by GetCopy. The Pwd and PwdCrypted setters here do not check it, so
    ''' they always encrypt or decrypt.
    ''' </summary>
    Friend Property IsCopy As Boolean
    Public Property DataBoxId As String
    Public Property Owner As String
    Public Property Disabled As Boolean
    Public Property IsOVM As Boolean
    Public Property UserName As String
    Public Property DoVlastnichRukou As Boolean
    Public Property TestDS As Boolean
    Public Property VoDZURL As String
    Public Property AutomatickyStahovatVODZ As Boolean
    Public Property OdesilatVODZ As Boolean
    Public Property LimitProObycejneZpravy As Long
    Public Property Pwd As String
        Get
            Return _pwd
        End Get
        Set(value As String)
            _pwd = value
            ' Unlike Config.ProxyPwd, there is no IsCopy check, so the encrypted form is rebuilt
            ' on every assignment, copies included.
            If value Is Nothing Then value = ""
            Dim s = value + "|" + New String("~", Math.Max(1, 46 - value.Length))
            Dim b = System.Text.Encoding.Unicode.GetBytes(s)
            Dim encLen As Integer
            _pwdCrypted = Fncs.DataEncrypt(b, 0, b.Length, encLen).ToArray
        End Set
    End Property
    Friend Property PwdCrypted As Byte()
        Get
            Return _pwdCrypted
        End Get
        Set(value As Byte())
            _pwdCrypted = value
            ' Decrypts immediately, so any assignment, including each row in LoadSettings, fails
            ' with ArgumentException when the "|~" marker is missing.
            Dim ms = Fncs.DataDecrypt(value)
            Dim s = System.Text.Encoding.Unicode.GetString(ms.ToArray)
            Dim i = s.IndexOf("|~")
            If i = -1 Then Throw New ArgumentException("Invalid password chars.")
            _pwd = s.Substring(0, i)
        End Set
    End Property

End Class
