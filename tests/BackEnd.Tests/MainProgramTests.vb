' The main program's (003) windows, used as frmMain and frmSettings open them, against the SQL Server
' stand-in with JallevexDS.sql and the ISDS stand-in (IsdsFixture). Modal dialogs and message boxes
' that the windows open are answered from a timer on the test's thread (WithDialog/WithMsgBox).

''' <summary>
''' The SQL Server stand-in with the program's database (JallevexDS.sql), the ISDS stand-in, and a
''' JallevexDS.config for the stand-in's login in a temporary folder. Tests that use the program's one
''' Core (DataBoxInstance) and the running values join the collection "MainProgram".
''' </summary>
Public Class MainProgramFixture
    Implements IDisposable

    ''' <summary>
    ''' Created with the fixture and disposed first in Dispose.
    ''' </summary>
    Public ReadOnly Isds As New IsdsFixture
    Public ReadOnly ConfigFile As String
    ''' <summary>
    ''' A new GUID-named folder per fixture holds the database files and the config file, so
    ''' separate runs do not share files; Dispose deletes it.
    ''' </summary>
    Private ReadOnly _folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "mainprogram-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _server As Diagnostics.Process

    Public Sub New()
        ' Climbs from the test binaries' folder to the one holding BackEnd.sln, the base for the
        ' server program and the SQL script. If no ancestor holds it, GetDirectoryName ends at
        ' Nothing and Path.Combine throws.
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(root, "BackEnd.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        IO.Directory.CreateDirectory(_folder)
        ' Binding port 0 lets the OS pick a free loopback port. The listener is stopped at once so
        ' the server can take that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' Runs SqlServer.exe under mono on that port, with the new folder as its data, the login
        ' ds, and JallevexDS.sql run into a database named JallevexDS. Standard output is
        ' redirected so that readiness can be read.
        _server = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", String.Format("""{0}"" --port {1} --data ""{2}"" --login ds:Heslo.123 --script JallevexDS=""{3}""",
            IO.Path.Combine(root, "bin", "SqlServer.exe"), port, _folder, IO.Path.Combine(root, "002_JallevexDataBox2", "sql", "JallevexDS.sql"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim line As String
        ' Waits for a line starting "Listening". A Nothing line means the output ended before the
        ' process was ready, and the constructor fails.
        Do
            line = _server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("SqlServer.exe did not start")
        Loop Until line.StartsWith("Listening")
        ' Reads the rest of the output on a background thread so that a full pipe cannot block the
        ' server. IsBackground keeps this thread from holding the test process open.
        Dim drain As New Threading.Thread(Sub() _server.StandardOutput.ReadToEnd()) With {.IsBackground = True}
        drain.Start()
        ' The file as ConfigDB.StoreDBConfig writes it (that one always writes beside the program).
        Dim cred = Text.Encoding.UTF8.GetBytes("ds|||Heslo.123|||")
        ConfigFile = IO.Path.Combine(_folder, "JallevexDS.config")
        Call New XElement("JallevexDS.Config", New XElement("Server", "127.0.0.1," & port), New XElement("DB", "JallevexDS"), New XElement("WinAuth", False),
                          New XElement("Credentials", Convert.ToBase64String(Jallevex.DataBox2.Fncs.DataEncrypt(cred, 0, cred.Length, 0).ToArray()))).Save(ConfigFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Isds.Dispose()
        ' Errors while killing the server or deleting the folder are swallowed, so cleanup does
        ' not fail the test run.
        Try
            _server.Kill()
            ' Waits up to 5 s for the process to exit so that its files are released before the
            ' folder is deleted.
            _server.WaitForExit(5000)
            IO.Directory.Delete(_folder, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' xUnit makes one MainProgramFixture for every class marked Collection("MainProgram") and does not
''' run those classes in parallel. They rely on that because they share Program.DataBoxInstance and
''' its saved settings.
''' </summary>
<Xunit.CollectionDefinition("MainProgram")>
Public Class MainProgramCollection
    Implements Xunit.ICollectionFixture(Of MainProgramFixture)
End Class

<Xunit.Collection("MainProgram")>
Public Class MainProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The watchdog's timer first fires after 60 s and then every 5 s, so windows opened after the
    ''' first round are closed too. Each Close is posted through BeginInvoke onto the form's own
    ''' thread.
    ''' </summary>
    Private ReadOnly _f As MainProgramFixture
    ''' <summary>Closes every open window once a test has run for a minute, so that a box nobody answers fails the test instead of hanging it.</summary>
    Private ReadOnly _watchdog As New Threading.Timer(Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList().ForEach(Sub(o) o.BeginInvoke(New Action(AddressOf o.Close))), Nothing, 60000, 5000)

    ''' <summary>Starts the program's Core from the config file; settings: WS = the ISDS stand-in, accounts of its FO and PO users.</summary>
    Public Sub New(f As MainProgramFixture)
        ' xUnit builds a new instance for each test, so every test starts from the same saved
        ' settings whatever an earlier test stored.
        _f = f
        ' WithMsgBox answers any box StartCore shows and returns its text, so asserting "" means
        ' startup showed no box.
        Xunit.Assert.Equal("", WithMsgBox(Sub() Xunit.Assert.True(Jallevex.DataBox2.MultiBox.Program.StartCore(f.ConfigFile))))
        Dim core = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance
        ' Settings are edited on a copy from GetCopy and then handed to StoreChanges together with
        ' the core.
        Dim cfg = core.Config.GetCopy()
        cfg.WS = f.Isds.BaseUrl
        cfg.ISDbPrefix = ""
        cfg.CertType = Jallevex.DataBox2.CertificateTypeEnum.None
        cfg.CertHash = Nothing
        ' Clearing drops accounts an earlier test added, such as "ovm8q2z". Only the FoBox account
        ' is given LimitProObycejneZpravy.
        cfg.Accounts.Clear()
        cfg.Accounts.Add(New Jallevex.DataBox2.ConfigAccount With {.DataBoxId = IsdsFixture.FoBox, .Owner = "Jan Novák", .UserName = "jnovak01", .Pwd = "Heslo-FO-2031", .VoDZURL = f.Isds.BaseUrl & "/DS/vodz", .LimitProObycejneZpravy = 1000000})
        cfg.Accounts.Add(New Jallevex.DataBox2.ConfigAccount With {.DataBoxId = IsdsFixture.PoBox, .Owner = "Stavby Morava", .UserName = "stavby01", .Pwd = "Heslo-PO-2030", .VoDZURL = f.Isds.BaseUrl & "/DS/vodz"})
        core.Config.StoreChanges(core, cfg)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _watchdog.Dispose()
    End Sub

    ''' <summary>
    ''' Find with True also searches nested containers. A missing name throws
    ''' IndexOutOfRangeException at (0), and a control of another type fails the DirectCast.
    ''' </summary>
    Private Shared Function Ctl(Of T As Windows.Forms.Control)(f As Windows.Forms.Control, name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Runs act; when a form whose type name or caption is dialog opens meanwhile, onShown gets it. A
    ''' failure in onShown, or no such form within 30 s, closes the open dialogs and fails the test.
    ''' </summary>
    Private Shared Sub WithDialog(dialog As String, onShown As Action(Of Windows.Forms.Form), act As Action)
        ' Set inside the timer callback and rethrown only after act returns, because act is still
        ' running when a tick sees the failure.
        Dim failure As Exception = Nothing
        ' Counts 50 ms ticks, so the limit of 600 gives 30 s.
        Dim ticks = 0
        ' A WinForms timer ticks on the thread that created it, here the test's thread, while a
        ' modal dialog shown by act pumps that thread's messages.
        Dim t As New Windows.Forms.Timer With {.Interval = 50}
        Dim run = Sub(d As Windows.Forms.Form, open As List(Of Windows.Forms.Form))
                      Try
                          If d Is Nothing Then Throw New TimeoutException(dialog & " did not show")
                          onShown(d)
                      Catch ex As Exception
                          failure = ex
                          ' Closing every open modal form lets the ShowDialog calls inside act
                          ' return, so act ends and the failure can be rethrown.
                          For Each o In open.Where(Function(x) x.Modal AndAlso Not x.IsDisposed)
                              o.Close()
                          Next
                      End Try
                  End Sub
        AddHandler t.Tick, Sub()
                               Dim open = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
                               ' Only a visible form counts, matched by type name or caption, and
                               ' the first match in OpenForms is taken.
                               Dim d = open.FirstOrDefault(Function(o) o.Visible AndAlso (o.GetType().Name = dialog OrElse o.Text = dialog))
                               ticks += 1
                               If d Is Nothing AndAlso ticks < 600 Then Return
                               ' Stopping before handling means the callback runs at most once per
                               ' WithDialog call.
                               t.Stop()
                               ' run from the dialog's message loop, not inside this tick: timers do not tick in a
                               ' modal loop opened from a tick
                               If d Is Nothing Then run(d, open) Else d.BeginInvoke(run, d, open)
                           End Sub
        t.Start()
        Try
            act()
        Finally
            ' Disposing also stops a timer that is still waiting. If act returns before the dialog
            ' appears and before 30 s pass, no failure is recorded and WithDialog returns
            ' normally.
            t.Dispose()
        End Try
        ' ExceptionDispatchInfo rethrows the original exception with its stack trace, so an assert
        ' failing inside onShown reports as itself.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Runs act, answers the message box (Mono's MessageBoxForm) it shows; returns that box's text ("" when none showed).</summary>
    Friend Shared Function WithMsgBox(act As Action, Optional answer As Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK) As String
        Dim text As String = ""
        WithDialog("MessageBoxForm", Sub(d)
                                         ' The text is read by reflection from Mono's private
                                         ' field msgbox_text. Setting DialogResult on a modal form
                                         ' closes it.
                                         text = CStr(d.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d))
                                         d.DialogResult = answer
                                     End Sub, act)
        Return text
    End Function

    <Xunit.Fact>
    Public Sub StartsWithTheConfigFileAndNamesTheSetupProgramWithout()
        ' The constructor's settings are in force, so WS is the ISDS fixture's address.
        Xunit.Assert.Equal(_f.Isds.BaseUrl, Jallevex.DataBox2.MultiBox.Program.DataBoxInstance.Config.WS)
        Using main As New Jallevex.DataBox2.MultiBox.frmMain
            main.Show()
            ' frmMain's start date picker opens at 90 days before today.
            Xunit.Assert.Equal(Today.AddDays(-90), main.DateTimePickerOdData.Value.Date)
            Xunit.Assert.NotEqual("", main.lblVerzeCislo.Text)
        End Using

        ' A config path that does not exist makes StartCore return False and show a box, whose
        ' text must contain the name checked below.
        Dim said = WithMsgBox(Sub() Xunit.Assert.False(Jallevex.DataBox2.MultiBox.Program.StartCore(_f.ConfigFile & ".chybi")))
        Xunit.Assert.Contains("JallevexCalraDorConfigurationToo", said)
    End Sub

    <Xunit.Fact>
    Public Sub SettingsAreSavedAndReadBack()
        ' a certificate in the current user's store to pick (the ISDS stand-in's, public part only)
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Same upward search for BackEnd.sln as in the fixture's constructor.
        While Not IO.File.Exists(IO.Path.Combine(root, "BackEnd.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        ' The inner object is loaded from ISDS.p12 with its password. Building a second one from
        ' RawData keeps only the certificate bytes, so no private key goes into the store.
        Dim cert As New Security.Cryptography.X509Certificates.X509Certificate2(New Security.Cryptography.X509Certificates.X509Certificate2(IO.Path.Combine(root, "stubs", "ISDS", "ISDS.p12"), "isds").RawData)
        Dim store As New Security.Cryptography.X509Certificates.X509Store(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
        ' Added to the current user's personal store so that the dialog below can list it. Finally
        ' removes it even when an assertion fails.
        store.Add(cert)
        Try
            Using frm As New Jallevex.DataBox2.MultiBox.frmSettings
                frm.Show()
                Xunit.Assert.Equal(_f.Isds.BaseUrl, frm.txtWS.Text)
                ' The spaces around the address must be gone from the value read back.
                frm.txtWS.Text = " http://127.0.0.1:9/ "
                frm.txtISDbPrefix.Text = "IS."
                frm.tc.SelectedTab = frm.tpAdvanced
                ' The enum value is used as the list index, so the combo's items must follow
                ' CertificateTypeEnum's order.
                frm.cboCertType.SelectedIndex = Jallevex.DataBox2.CertificateTypeEnum.Personal
                WithDialog("Výběr certifikátu", Sub(d)
                                                    Dim lst = d.Controls.OfType(Of Windows.Forms.ListBox)().First()
                                                    ' Picks the list entry with the test certificate's
                                                    ' thumbprint; First throws if the dialog does not
                                                    ' list it. The accept button then closes the dialog.
                                                    lst.SelectedItem = lst.Items.Cast(Of Security.Cryptography.X509Certificates.X509Certificate2).First(Function(c) c.Thumbprint = cert.Thumbprint)
                                                    CType(d.AcceptButton, Windows.Forms.Button).PerformClick()
                                                End Sub, Sub() frm.btnCertSelect.PerformClick())
                Xunit.Assert.Contains(cert.Subject, frm.txtCertDesc.Text)
                ' OK stores the settings. LoadConfig below reads them again from storage, so only
                ' what was persisted passes.
                frm.btnOK.PerformClick()
            End Using

            Dim core = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance
            core.LoadConfig()
            ' This leaves WS pointing elsewhere; the next test's constructor sets it back.
            Xunit.Assert.Equal("http://127.0.0.1:9/", core.Config.WS)
            Xunit.Assert.Equal("IS.", core.Config.ISDbPrefix)
            Xunit.Assert.Equal(Jallevex.DataBox2.CertificateTypeEnum.Personal, core.Config.CertType)
            Xunit.Assert.Equal(cert.GetCertHashString(), core.Config.CertHash)
            ' ConfigRunningValues must follow the saved certificate type too, not only the config
            ' object.
            Xunit.Assert.Equal(Jallevex.DataBox2.CertificateTypeEnum.Personal, Jallevex.DataBox2.ConfigRunningValues.CertificateType)
        Finally
            store.Remove(cert)
            store.Close()
        End Try
    End Sub

    <Xunit.Fact>
    Public Sub AccountsAreAddedChangedAndRemoved()
        Using frm As New Jallevex.DataBox2.MultiBox.frmSettings
            frm.Show()
            ' tsbAdd opens frmAccountChange, and the handler fills it in and presses its OK.
            WithDialog("frmAccountChange", Sub(d)
                                               Ctl(Of Windows.Forms.TextBox)(d, "txtId").Text = "ovm8q2z"
                                               Ctl(Of Windows.Forms.TextBox)(d, "txtOwner").Text = "Městský úřad"
                                               Ctl(Of Windows.Forms.TextBox)(d, "txtUser").Text = "mukm0001"
                                               Ctl(Of Windows.Forms.TextBox)(d, "txtPwd").Text = "Heslo-OVM-2032"
                                               Ctl(Of Windows.Forms.Button)(d, "btnOK").PerformClick()
                                           End Sub, Sub() frm.tsbAdd.PerformClick())
            ' Makes the grid's current row the one bound to the account with this id, for the edit
            ' and delete buttons below. Single throws if the id is missing or appears twice.
            Dim pick = Sub(id As String) frm.dgv.CurrentCell = frm.dgv.Rows.Cast(Of Windows.Forms.DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, Jallevex.DataBox2.ConfigAccount).DataBoxId = id).Cells(0)
            pick(IsdsFixture.FoBox)
            WithDialog("frmAccountChange", Sub(d)
                                               Ctl(Of Windows.Forms.TextBox)(d, "txtOwner").Text = "Jan Novák ml."
                                               Ctl(Of Windows.Forms.Button)(d, "btnOK").PerformClick()
                                           End Sub, Sub() frm.tsbEdit.PerformClick())
            pick(IsdsFixture.PoBox)
            ' tsbDelete asks for confirmation in a message box, which is answered Yes.
            WithMsgBox(Sub() frm.tsbDelete.PerformClick(), Windows.Forms.DialogResult.Yes)
            frm.btnOK.PerformClick()
        End Using

        Dim core = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance
        core.LoadConfig()
        Dim accts = core.Config.Accounts.OrderBy(Function(a) a.DataBoxId).ToList()
        ' Sorting by DataBoxId makes the check independent of list order; the expected sequence
        ' puts FoBox first.
        Xunit.Assert.Equal(Of String)({IsdsFixture.FoBox, "ovm8q2z"}, accts.Select(Function(a) a.DataBoxId))
        Xunit.Assert.Equal("Jan Novák ml.", accts(0).Owner)
        Xunit.Assert.Equal("Heslo-OVM-2032", accts(1).Pwd)
        ' An account added through the dialog keeps a limit of 0.
        Xunit.Assert.Equal(0, accts(1).LimitProObycejneZpravy)
    End Sub

    <Xunit.Fact>
    Public Sub PasswordCheckShowsTheExpiryOrRefusesAWrongPassword()
        Dim cfg = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance.Config.GetCopy()
        Using d As New Jallevex.DataBox2.MultiBox.frmAccountChange
            ' Init with True and an account opens the dialog on FoBox's entry in a copy of the
            ' settings.
            d.Init(True, cfg, cfg.Accounts.First(Function(a) a.DataBoxId = IsdsFixture.FoBox))
            d.Show()
            ' Mono's HttpWebRequest awaits parts of a request without ConfigureAwait(False), so a WCF call
            ' made on a thread that holds the WinForms SynchronizationContext now and then posts its
            ' continuation to that thread, which is blocked waiting for it, until the 30 s timeout. The
            ' stand-in has answered by then; the check is clicked without that context.
            Dim check = Function(f As Jallevex.DataBox2.MultiBox.frmAccountChange) WithMsgBox(Sub()
                                                                                                 Dim ui = Threading.SynchronizationContext.Current
                                                                                                 Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
                                                                                                 Try
                                                                                                     f.ButtonValid.PerformClick()
                                                                                                 Finally
                                                                                                     Threading.SynchronizationContext.SetSynchronizationContext(ui)
                                                                                                 End Try
                                                                                             End Sub)
            ' With the configured password, the box's text must give the expiry.
            Dim said = check(d)
            Xunit.Assert.StartsWith("Platnost hesla do ", said)
            Xunit.Assert.Contains("2031", said)
            ' Only the dialog's password box changes; the saved settings keep the right password.
            Ctl(Of Windows.Forms.TextBox)(d, "txtPwd").Text = "Spatne-heslo"
            said = check(d)
            Xunit.Assert.StartsWith("Nesprávné přihlašovací údaje.", said)

            ' a new account with its disable box ticked is not checked, and leaves no account behind
            Using n As New Jallevex.DataBox2.MultiBox.frmAccountChange
                ' Init with False and Nothing opens the dialog for a new account.
                n.Init(False, cfg, Nothing)
                n.Show()
                Ctl(Of Windows.Forms.TextBox)(n, "txtId").Text = "ovm8q2z"
                Ctl(Of Windows.Forms.TextBox)(n, "txtUser").Text = "mukm0001"
                Ctl(Of Windows.Forms.TextBox)(n, "txtPwd").Text = "Heslo-OVM-2032"
                Ctl(Of Windows.Forms.CheckBox)(n, "chckDisable").Checked = True
                ' With the disable box ticked, the refusal comes back as the box's text.
                Xunit.Assert.Equal("Zakázaný účet nelze ověřit.", check(n))
            End Using
        End Using
        ' Reloading from storage shows that neither dialog saved an account.
        Jallevex.DataBox2.MultiBox.Program.DataBoxInstance.LoadConfig()
        Xunit.Assert.DoesNotContain(Jallevex.DataBox2.MultiBox.Program.DataBoxInstance.Config.Accounts, Function(a) a.DataBoxId = "ovm8q2z")
    End Sub

    <Xunit.Fact>
    Public Sub AccountsAreExportedAndImportedBack()
        ' A GUID-named file in the temp folder, deleted only after the window has closed.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".binacct")
        Using frm As New Jallevex.DataBox2.MultiBox.frmSettings
            frm.Show()
            Dim said = ""
            WithDialog("frmAcctExport", Sub(d)
                                            Ctl(Of Windows.Forms.TextBox)(d, "txtFileName").Text = file
                                            ' Ticks the row whose second column holds FoBox's id.
                                            ' The nested WithMsgBox catches the box that the
                                            ' dialog's OK shows while the export dialog is still
                                            ' open.
                                            Ctl(Of Windows.Forms.ListView)(d, "lvAccounts").Items.Cast(Of Windows.Forms.ListViewItem).Single(Function(i) i.SubItems(1).Text = IsdsFixture.FoBox).Checked = True
                                            said = WithMsgBox(Sub() Ctl(Of Windows.Forms.Button)(d, "btnOK").PerformClick())
                                        End Sub, Sub() frm.tsbExport.PerformClick())
            Xunit.Assert.Equal("Export proběhl úspěšně.", said)
            ' The exported file must not hold the password as plain text.
            Xunit.Assert.DoesNotContain("Heslo-FO-2031", IO.File.ReadAllText(file))

            ' the exported login differs from the one in the settings now; the import brings it back
            DirectCast(frm.dgv.DataSource, ComponentModel.BindingList(Of Jallevex.DataBox2.ConfigAccount)).First(Function(a) a.DataBoxId = IsdsFixture.FoBox).Pwd = "jine"
            ' Two waits run at once. The inner one answers Mono's open-file dialog (form type
            ' DialogForm) that tsbImport shows, and the outer one handles frmAcctImport.
            WithDialog("frmAcctImport", Sub(d)
                                            ' The file holds one account, so the first row is
                                            ' FoBox's.
                                            Ctl(Of Windows.Forms.ListView)(d, "lvAccounts").Items(0).Checked = True
                                            said = WithMsgBox(Sub() Ctl(Of Windows.Forms.Button)(d, "btnOK").PerformClick())
                                        End Sub,
                       Sub() WithDialog("DialogForm", Sub(o)
                                                          ' the open-file dialog: its file name box and its Open button
                                                          Dim fd = o.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
                                                          ' DialogForm keeps its file dialog in the private
                                                          ' field owner. That object's base type holds the
                                                          ' name box and the Open button, all read by
                                                          ' reflection from Mono's internals.
                                                          Dim field = Function(n As String) fd.GetType().BaseType.GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(fd)
                                                          DirectCast(field("fileNameComboBox"), Windows.Forms.ComboBox).Text = file
                                                          DirectCast(field("openSaveButton"), Windows.Forms.Button).PerformClick()
                                                      End Sub, Sub() frm.tsbImport.PerformClick()))
            Xunit.Assert.Equal("Import proběhl úspěšně.", said)
            ' OK stores the imported settings before LoadConfig reads them below.
            frm.btnOK.PerformClick()
        End Using
        IO.File.Delete(file)

        Dim core = Jallevex.DataBox2.MultiBox.Program.DataBoxInstance
        core.LoadConfig()
        Dim fo = core.Config.Accounts.Single(Function(a) a.DataBoxId = IsdsFixture.FoBox)
        Xunit.Assert.Equal("Heslo-FO-2031", fo.Pwd)
        ' what the file does not hold stays as it was
        Xunit.Assert.Equal(_f.Isds.BaseUrl & "/DS/vodz", fo.VoDZURL)
        Xunit.Assert.Equal(1000000, fo.LimitProObycejneZpravy)
    End Sub

    <Xunit.Fact>
    Public Sub DataBoxIsFoundByIdAndAnUnknownOrEmptyIdIsReported()
        Using frm As New Jallevex.DataBox2.MultiBox.frmOveritIDDatoveSchranky
            frm.Show()
            ' The window's result shows in txtState and the owner data in the property grid.
            Dim id = Ctl(Of Windows.Forms.TextBox)(frm, "txtID")
            Dim state = Ctl(Of Windows.Forms.TextBox)(frm, "txtState")
            Dim grid = Ctl(Of Windows.Forms.PropertyGrid)(frm, "pgOwner")
            id.Text = IsdsFixture.PoBox
            Ctl(Of Windows.Forms.Button)(frm, "btnDohledat").PerformClick()
            Xunit.Assert.Equal("OK", state.Text)
            Dim found = DirectCast(grid.SelectedObject, Jallevex.DataBox2.Services.ISDSServices.WSDB_Search.tDbOwnerInfoExt)
            ' Owner data as the ISDS fixture keeps it for PoBox.
            Xunit.Assert.Equal("27074358", found.ic)
            Xunit.Assert.Equal("Stavby Morava s.r.o.", found.firmName)

            ' Both an unknown id and an empty box must give a state other than OK and clear the
            ' grid, so a previous result is not left on show.
            For Each unknown In {"xxxxxxx", ""}
                id.Text = unknown
                Ctl(Of Windows.Forms.Button)(frm, "btnDohledat").PerformClick()
                Xunit.Assert.NotEqual("OK", state.Text)
                Xunit.Assert.Null(grid.SelectedObject)
            Next
        End Using
    End Sub

    ''' <summary>Sends a large (VoDZ) message with one file from the PO box to the FO box; returns its ID.</summary>
    Private Function SendLargeMessage(content As String) As String
        ' The connector is built from the PoBox account in ConfigRunningValues, so it depends on
        ' the constructor's settings.
        Dim ex As Exception = Nothing
        Dim id = Jallevex.DataBox2.Services.Operations.Operations_VODZ_CreateBigMessage(
            New Jallevex.DataBox2.Services.Connector(Jallevex.DataBox2.ConfigRunningValues.GetAcctByDataBoxId(IsdsFixture.PoBox)),
            New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tMessageCreateInput With {
                .dmEnvelope = New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tMessageCreateInputDmEnvelope With {.dbIDRecipient = IsdsFixture.FoBox, .dmAnnotation = "Výkresy"},
                .dmFiles = {New Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tFilesArrayDmFile With {.dmFileDescr = "vykres.txt", .dmMimeType = "text/plain",
                            .dmFileMetaType = Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tFilesArrayDmFileDmFileMetaType.main, .Item = Text.Encoding.UTF8.GetBytes(content)}}}, ex)
        Xunit.Assert.Null(ex)
        Return id
    End Function

    <Xunit.Fact>
    Public Sub MessageAndLargeMessageAreShownById()
        ' Both messages go from PoBox to FoBox: one is sent through the fixture, the other as a
        ' large message.
        Dim ids = {_f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Nabídka", "cena 100"), SendLargeMessage("velký výkres")}
        Using main As New Jallevex.DataBox2.MultiBox.frmMain
            main.Show()
            ' i = 0 opens the viewer through btnDownloadIncomingMsgToViewer and i = 1 through
            ' ButtonVODZ; both open the same dialog type.
            For i = 0 To 1
                Dim shown As Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations.tReturnedMessageDmDm = Nothing
                WithDialog("frmDownloadIncomingMsgToViewer", Sub(d)
                                                                 Ctl(Of Windows.Forms.ComboBox)(d, "cboDataBox").SelectedValue = IsdsFixture.FoBox
                                                                 Ctl(Of Windows.Forms.TextBox)(d, "txtID").Text = ids(i)
                                                                 Ctl(Of Windows.Forms.Button)(d, "btnStahnout").PerformClick()
                                                                 Xunit.Assert.Equal("OK", Ctl(Of Windows.Forms.TextBox)(d, "txtState").Text)
                                                                 ' Captured inside the handler and checked after
                                                                 ' WithDialog returns. A failed assert in the handler
                                                                 ' is rethrown by WithDialog first.
                                                                 shown = Ctl(Of Windows.Forms.PropertyGrid)(d, "pgMessageData").SelectedObject
                                                                 ' Closing the modal dialog lets the button click,
                                                                 ' and with it WithDialog, return.
                                                                 d.Close()
                                                             End Sub, Sub() Ctl(Of Windows.Forms.Button)(main, If(i = 0, "btnDownloadIncomingMsgToViewer", "ButtonVODZ")).PerformClick())
                Xunit.Assert.Equal(ids(i), shown.dmID)
                Xunit.Assert.Equal(If(i = 0, "cena 100", "velký výkres"), Text.Encoding.UTF8.GetString(shown.dmFiles.Single().Item))
            Next
        End Using
    End Sub

    <Xunit.Fact>
    Public Sub ZfoOfAReceivedASentAndALargeMessageIsSaved()
        Dim sent = _f.Isds.Send(IsdsFixture.PoBox, IsdsFixture.FoBox, "Smlouva", "podepsat")
        Dim large = SendLargeMessage("příloha")
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zfo")
        Using main As New Jallevex.DataBox2.MultiBox.frmMain
            main.Show()
            WithDialog("frmZFOVODZ", Sub(o)
                                         Dim d = DirectCast(o, Jallevex.DataBox2.MultiBox.Forms.frmZFOVODZ)
                                         ' Each tuple is box, id and whether it is a large
                                         ' message. The same message is saved from the recipient's
                                         ' box and then the sender's, then the large one from the
                                         ' recipient's.
                                         For Each c In {(IsdsFixture.FoBox, sent, False), (IsdsFixture.PoBox, sent, False), (IsdsFixture.FoBox, large, True)}
                                             d.cboDataBox.SelectedValue = c.Item1
                                             d.txtID.Text = c.Item2
                                             d.chckVoDZ.Checked = c.Item3
                                             ' SaveZfo is called directly with the target path.
                                             d.SaveZfo(file)
                                             Xunit.Assert.StartsWith("ZFO uloženo", d.txtState.Text)
                                             ' The file is decoded as CMS signed data, and its
                                             ' signed content must contain the message id.
                                             Dim cms As New Security.Cryptography.Pkcs.SignedCms()
                                             cms.Decode(IO.File.ReadAllBytes(file))
                                             Xunit.Assert.Contains(c.Item2, Text.Encoding.UTF8.GetString(cms.ContentInfo.Content))
                                             ' Deleted each round so that the next check reads the
                                             ' newly saved file.
                                             IO.File.Delete(file)
                                         Next
                                         ' Closing the dialog lets btnZFO's click return.
                                         d.Close()
                                     End Sub, Sub() Ctl(Of Windows.Forms.Button)(main, "btnZFO").PerformClick())
        End Using
    End Sub
End Class
