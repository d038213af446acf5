' The setup program (005): frmSetup loads the saved file, checks the login and saves the file that
' the main program reads.
<Collection("SqlServer")>
Public Class SetupProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The shared fixture that runs the database server; one instance serves every test in the
    ''' collection.
    ''' </summary>
    Private ReadOnly _db As SqlServerFixture
    ''' <summary>
    ''' The config file sits beside the test binaries. ConfigDB writes it there, and the setup form
    ''' loads it from there. Dispose deletes it, so each test starts without a saved file.
    ''' </summary>
    Private ReadOnly _configPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JallevexDS.config")

    Public Sub New(db As SqlServerFixture)
        _db = db
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(_configPath)
    End Sub

    Private Function ShowSetup() As Jallevex.CalraDor.ConfigurationTool.frmSetup
        ' Show runs the form's load handler, so the fields are already filled from any saved file
        ' when the tests read them.
        Dim f As New Jallevex.CalraDor.ConfigurationTool.frmSetup
        f.Show()
        Return f
    End Function

    Private Sub FillLogin(f As Jallevex.CalraDor.ConfigurationTool.frmSetup)
        f.txtServer.Text = _db.Server
        f.txtUser.Text = SqlServerFixture.User
        f.txtPwd.Text = SqlServerFixture.Password
        f.cboDatabase.Text = SqlServerFixture.JallevexDb
    End Sub

    Private Shared Function Check(f As Jallevex.CalraDor.ConfigurationTool.frmSetup) As String
        ' Clicks Check through WithMsgBox and returns the text it captures. The tests match that
        ' text against the success or failure wording.
        Return MainProgramTests.WithMsgBox(AddressOf f.btnCheck.PerformClick)
    End Function

    <Fact>
    Public Sub SavedFileFillsTheFieldsOnLoad()
        ConfigDB.StoreDBConfig(_db.Server, SqlServerFixture.JallevexDb, False, SqlServerFixture.User, SqlServerFixture.Password)
        Using f = ShowSetup()
            Assert.Equal(_db.Server, f.txtServer.Text)
            Assert.Equal(SqlServerFixture.JallevexDb, f.cboDatabase.Text)
            Assert.Equal(SqlServerFixture.User, f.txtUser.Text)
            Assert.Equal(SqlServerFixture.Password, f.txtPwd.Text)
            Assert.True(f.txtUser.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CheckListsOnlyDatabasesHoldingSettingsAndKeepsTheChosenOne()
        Using f = ShowSetup()
            FillLogin(f)
            Assert.Contains("úspěšný", Check(f))
            ' The database list is the DataTable bound to the combo box, read through its "name"
            ' column.
            Dim names = CType(f.cboDatabase.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))).ToList()
            Assert.Contains(SqlServerFixture.JallevexDb, names)
            ' Database is the test-script database and holds no program settings, so the check
            ' must leave it out.
            Assert.DoesNotContain(SqlServerFixture.Database, names)
            Assert.Equal(SqlServerFixture.JallevexDb, f.cboDatabase.Text)

            ' A wrong login is told to the user and lists nothing; the check can be run again.
            f.txtPwd.Text = "wrong"
            ' DataSource is cleared first, so the Null assertion proves that the failed check
            ' bound no list.
            f.cboDatabase.DataSource = Nothing
            Assert.Contains("selhal", Check(f))
            Assert.Null(f.cboDatabase.DataSource)
            f.txtPwd.Text = SqlServerFixture.Password
            Assert.Contains("úspěšný", Check(f))
            Assert.NotNull(f.cboDatabase.DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub CheckKeepsAChosenDatabaseThatIsNotFirstInTheList()
        ' A copy of the program's database under another name gives a second database that holds
        ' settings, and it sorts before JallevexDS. The check must still keep the chosen name
        ' rather than take row 0.
        Dim other = IO.Path.Combine(_db.DataFolder, "Archiv.db")
        IO.File.Copy(IO.Path.Combine(_db.DataFolder, SqlServerFixture.JallevexDb & ".db"), other)
        Try
            Using f = ShowSetup()
                FillLogin(f)
                Assert.Contains("úspěšný", Check(f))
                Assert.Equal("Archiv", CType(f.cboDatabase.DataSource, DataTable).Rows(0)("name"))
                Assert.Equal(SqlServerFixture.JallevexDb, f.cboDatabase.Text)
            End Using
        Finally
            ' The copy is removed even if an assertion fails, so other tests still see one
            ' settings database.
            IO.File.Delete(other)
        End Try
    End Sub

    <Fact>
    Public Sub OkWritesTheFileTheMainProgramReads()
        Using f = ShowSetup()
            FillLogin(f)
            ' OK is expected to save the file and close with DialogResult.OK. The file is then
            ' read back the way the main program reads it.
            f.btnOK.PerformClick()
            Assert.Equal(Windows.Forms.DialogResult.OK, f.DialogResult)
        End Using
        Dim core As New Core(ConfigDB.LoadDBConfig(_configPath))
        ' LoadConfig reads the settings from the database named in the file, so a non-null Config
        ' shows that the saved login works.
        core.LoadConfig()
        Assert.NotNull(core.Config)
    End Sub

End Class
