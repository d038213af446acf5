' Tests of the SQL Server stand-in (stubs/SqlServer) through the product's DataConnector library.
<Xunit.Collection("SqlServer")>
Public Class SqlServerStandInTests
    ''' <summary>
    ''' Fixture shared by every test in the "SqlServer" collection; it supplies the server address,
    ''' and the tests read the database, login and password from its shared constants.
    ''' </summary>
    Private ReadOnly _db As SqlServerFixture

    Public Sub New(db As SqlServerFixture)
        _db = db
    End Sub

    ''' <summary>
    ''' Builds a new engine and pool on each call and returns the pool's connect result; the
    ''' optional password lets a test try a login that is refused.
    ''' </summary>
    Private Function Connect(Optional password As String = SqlServerFixture.Password) As DataConnector.DataConnector.Results.ConnectResult
        Dim engine As New DataConnector.DataConnector.Engine
        ' The pool name is "t" plus a GUID in "N" format (32 hex digits, no hyphens), so each call
        ' gets a pool of its own.
        Dim pool = engine.ConnectionPools.Create(New DataConnector.DataConnector.ConnectionPoolParams(
            "t" & Guid.NewGuid().ToString("N"), _db.Server, SqlServerFixture.Database, False, SqlServerFixture.User, password, 10, "Czech", "Info", 5, True, 3, 5))
        Return pool.CreateConnect()
    End Function

    ''' <summary>
    ''' Connects with the configured login and fails the test, showing the exception message, unless
    ''' the state is Ok.
    ''' </summary>
    Private Function Session() As DataConnector.DataConnector.Session
        Dim r = Connect()
        Assert(r.State = DataConnector.DataConnector.SqlConnectStateEnum.Ok, If(r.Exception Is Nothing, "", r.Exception.Message))
        Return r.Session
    End Function

    Private Shared Sub Assert(condition As Boolean, Optional message As String = "")
        Xunit.Assert.True(condition, message)
    End Sub

    Private Shared Function P(name As String, value As Object) As DataConnector.DataConnector.SqlParam
        Return New DataConnector.DataConnector.SqlParam(name, value)
    End Function

    ''' <summary>
    ''' Runs a select on the session and returns the rows of the first result set only, failing the
    ''' test if the statement reported an exception.
    ''' </summary>
    Private Shared Function Rows(s As DataConnector.DataConnector.Session, query As String) As List(Of Object())
        Dim r = s.ExecuteSimpleStmt.CommandSelect(query, 0, 20)
        Assert(r.Exception Is Nothing, If(r.Exception Is Nothing, "", r.Exception.Message))
        Return r.Results(0).Data
    End Function

    <Xunit.Fact>
    Public Sub OnlyTheConfiguredLoginConnects()
        Dim ok = Connect()
        Xunit.Assert.Equal(DataConnector.DataConnector.SqlConnectStateEnum.Ok, ok.State)
        ' Closes the successful session before trying the bad login, so the test leaves no session
        ' open.
        ok.Session.Close(True)
        ' The pool reads the procedures' metadata when it is made, so a wrong login fails there.
        Dim ex = Xunit.Assert.Throws(Of Data.SqlClient.SqlException)(Function() Connect("wrong"))
        ' 18456 is SQL Server's login-failed error number.
        Xunit.Assert.Equal(18456, ex.Number)
    End Sub

    <Xunit.Fact>
    Public Sub InsertReturnsItsIdentityAndSelectGivesDeclaredTypes()
        Dim s = Session()
        Dim made As New Date(2024, 3, 5, 14, 30, 15)
        Dim ins = s.ExecuteSimpleStmt.CommandInsertWithReturnIdentity("Items", {P("Name", "Select"), P("Qty", CByte(3)), P("Made", made), P("Data", New Byte() {1, 2, 3})}, False, 20)
        Assert(ins.Exception Is Nothing)
        ' The identity comes back through the result's Value, converted to Integer for the lookup
        ' and the comparison below.
        Dim id = CInt(ins.Value)
        Dim row = Rows(s, "SELECT Id, Name, Qty, Active, Made, Data, Code FROM Items WHERE Id = " & id)(0)
        Xunit.Assert.Equal(Of Object)(id, row(0))
        Xunit.Assert.Equal(Of Object)("Select", row(1))
        Xunit.Assert.Equal(Of Object)(CByte(3), row(2))
        ' Active and Code were never inserted, so True and DBNull here are the table's own values
        ' for a row that leaves them out.
        Xunit.Assert.Equal(Of Object)(True, row(3))
        Xunit.Assert.Equal(Of Object)(made, row(4))
        Xunit.Assert.Equal(New Byte() {1, 2, 3}, CType(row(5), Byte()))
        Xunit.Assert.IsType(Of DBNull)(row(6))
        Dim second = s.ExecuteSimpleStmt.CommandInsertWithReturnIdentity("Items", {P("Name", "Select2")}, False, 20)
        ' A second insert right after gets the next identity, e.g. 41 then 42.
        Xunit.Assert.Equal(id + 1, CInt(second.Value))
        s.Close(True)
    End Sub

    <Xunit.Fact>
    Public Sub UpdateAndDeleteMatchTheirKeysIncludingANullKey()
        Dim s = Session()
        ' Two rows share the Name "Keyed"; only the second has a Code, so Code tells them apart.
        s.ExecuteSimpleStmt.CommandInsert("Items", {P("Name", "Keyed"), P("Qty", CByte(1))}, False, 20)
        s.ExecuteSimpleStmt.CommandInsert("Items", {P("Name", "Keyed"), P("Code", "C1"), P("Qty", CByte(1))}, False, 20)
        ' The key list holds Code = Nothing, and the test expects it to match the row whose Code
        ' is NULL rather than the "C1" row.
        Dim upd = s.ExecuteSimpleStmt.CommandUpdate("Items", {P("Qty", CByte(9))}, {P("Name", "Keyed"), P("Code", Nothing)}, True, 20)
        Assert(upd.Exception Is Nothing)
        Dim qty = Rows(s, "SELECT Code, Qty FROM Items WHERE Name = 'Keyed' ORDER BY Id")
        ' Ordered by Id, row 0 is the NULL-Code row, updated to 9, and row 1 is the "C1" row,
        ' still 1.
        Xunit.Assert.Equal(Of Object)(CByte(9), qty(0)(1))
        Xunit.Assert.Equal(Of Object)(CByte(1), qty(1)(1))
        ' Deleting by Name plus Code "C1" removes only the second row, leaving the one whose Code
        ' is NULL.
        Dim del = s.ExecuteSimpleStmt.CommandDelete("Items", {P("Name", "Keyed"), P("Code", "C1")}, False, 20)
        Assert(del.Exception Is Nothing)
        Dim left = Rows(s, "SELECT Code FROM Items WHERE Name = 'Keyed'")
        Xunit.Assert.Single(left)
        Xunit.Assert.IsType(Of DBNull)(left(0)(0))
        s.Close(True)
    End Sub

    <Xunit.Fact>
    Public Sub ProcedureGivesOutputReturnValueAndTwoResultSets()
        Dim s = Session()
        ' The third parameter is passed as Nothing; after the call it is read from
        ' ReturnedParams(0) as the new Id.
        Dim r = s.ExecuteSimpleStmt.ExecuteStoredProcedure("ItemAdd", DataConnector.DataConnector.SqlParamValue.CreateParams("Proc", CByte(4), Nothing), DataConnector.DataConnector.SqlStmtParamsModeEnum.ReturnOnlyRWParams, True, 20)
        Assert(r.Exception Is Nothing, If(r.Exception Is Nothing, "", r.Exception.Message))
        Xunit.Assert.Equal(0, CInt(r.Severity))
        Dim id = CInt(r.ReturnedParams(0).Value)
        ' The procedure gives two result sets: the added row, with Qty in column 2, and a single
        ' count that must equal the table's row count.
        Xunit.Assert.Equal(2, r.Results.Count)
        Xunit.Assert.Equal(Of Object)(id, r.Results(0).Data(0)(0))
        Xunit.Assert.Equal(Of Object)(CByte(4), r.Results(0).Data(0)(2))
        Xunit.Assert.Equal(Rows(s, "SELECT COUNT(*) FROM Items")(0)(0), r.Results(1).Data(0)(0))
        Xunit.Assert.Equal("added Proc", r.Events(0).PrintText)

        ' Calling again with the same name must report severity 1 with an "exists" message, and
        ' the row count for "Proc" stays at 1.
        Dim again = s.ExecuteSimpleStmt.ExecuteStoredProcedure("ItemAdd", DataConnector.DataConnector.SqlParamValue.CreateParams("Proc", CByte(4), Nothing), DataConnector.DataConnector.SqlStmtParamsModeEnum.ReturnOnlyRWParams, True, 20)
        Xunit.Assert.Equal(1, CInt(again.Severity))
        Xunit.Assert.Contains("Item Proc exists", again.Exception.Message)
        Xunit.Assert.Equal(1, Rows(s, "SELECT COUNT(*) FROM Items WHERE Name = 'Proc'")(0)(0))
        s.Close(True)
    End Sub

    <Xunit.Fact>
    Public Sub BatchInTransactionIsRolledBackAfterRaiserror()
        Dim s = Session()
        ' The test expects a batch created with True to run in one transaction, so the insert
        ' before the failing procedure is undone as well.
        Dim batch = s.CreateBatch(True, {})
        batch.CommandInsert("Items", {P("Name", "Batched")}, 20)
        batch.StoredProcedure("ItemFail", DataConnector.DataConnector.SqlParamValue.CreateParams("Batched"), DataConnector.DataConnector.SqlStmtParamsModeEnum.ReturnOnlyRWParams, 20)
        Dim state = batch.ExecuteBatch()
        batch.Close()
        ' The state was read before Close, so closing the batch does not change what is checked.
        Xunit.Assert.NotEqual(DataConnector.DataConnector.SqlStmtStateEnum.OK, state.State)
        Xunit.Assert.Equal(0, Rows(s, "SELECT COUNT(*) FROM Items WHERE Name = 'Batched'")(0)(0))
        s.Close(True)
    End Sub

    <Xunit.Fact>
    Public Sub MssqlDbReadsWritesCallsProceduresAndRollsBack()
        ' Plain SqlClient connection string built from the fixture's server and the shared
        ' database, user and password.
        Dim cs = "Data Source=" & _db.Server & ";Initial Catalog=" & SqlServerFixture.Database & ";User ID=" & SqlServerFixture.User & ";Password=" & SqlServerFixture.Password
        Dim db = DataConnector.DataConnector.MSSQL.Db.OpenConnection(cs, 1)
        ' Column names and values are parallel arrays, so "Name" takes "Raw" and "Qty" takes 2.
        db.SQLRawInsert("Items", {"Name", "Qty"}, {"Raw", CByte(2)}, Nothing, False, 20)
        ' SQLRawUpdate returns the number of rows it changed; exactly one row has the Name "Raw".
        Xunit.Assert.Equal(1, db.SQLRawUpdate("Items", {"Qty"}, {CByte(7)}, {"Name"}, {"Raw"}, True, 20))
        Xunit.Assert.Equal(Of Object)(CByte(7), db.ReadSync("SELECT Qty FROM Items WHERE Name = 'Raw'", False, 20)(0)(0))

        ' The third element is Nothing on entry; SQLExecSP writes the procedure's output into it,
        ' and the next assertion reads it back as the new Id.
        Dim params As Object() = {"RawProc", CByte(1), Nothing}
        Xunit.Assert.Equal(0, db.SQLExecSP("ItemAdd", params))
        Xunit.Assert.Equal(Of Object)(params(2), db.ReadSync("SELECT Id FROM Items WHERE Name = 'RawProc'", False, 20)(0)(0))

        db.TranBegin()
        db.SQLRawDelete("Items", {"Name"}, {"Raw"}, False, 20)
        ' Inside TranBegin the server's transaction count is 1, so the delete is still open and
        ' can be rolled back.
        Xunit.Assert.Equal(1, db.TranGetTranCount())
        db.TranRollback()
        Xunit.Assert.Single(db.ReadSync("SELECT Id FROM Items WHERE Name = 'Raw'", False, 20))
        db.SQLRawDelete("Items", {"Name"}, {"Raw"}, True, 20)
        Xunit.Assert.Empty(db.ReadSync("SELECT Id FROM Items WHERE Name = 'Raw'", False, 20))

        ' Output parameters come back through the array.
        Dim nq As Object() = {5, 0}
        ' The byte array pairs with nq element by element; @p1, flagged 1, is copied back into
        ' nq(1) after the statement, giving 5 + 1 = 6.
        db.SQLExecNQ("SET @p1 = @p0 + 1", nq, New Byte() {0, 1})
        Xunit.Assert.Equal(Of Object)(6, nq(1))

        ' A read that fails, or a row callback that throws, leaves the connection free for the next command.
        Xunit.Assert.ThrowsAny(Of Data.SqlClient.SqlException)(Function() db.ReadSync("SELECT Id FROM Items; RAISERROR('Stop', 17, 1)", False, 20))
        ' The callback's InvalidOperationException reaches the caller as is, and the next read
        ' shows the connection still serves commands.
        Xunit.Assert.Throws(Of InvalidOperationException)(Sub() db.OpenReader("SELECT Id FROM Items", New FailingRowReader).Read(Data.CommandBehavior.Default))
        Xunit.Assert.NotEmpty(db.ReadSync("SELECT Id FROM Items", False, 20))

        ' An insert that the database refuses fails.
        Xunit.Assert.Throws(Of DataConnector.DataConnector.DbException)(Function() db.SQLRawInsert("Items", {"Name"}, {Nothing}, Nothing, False, 20))

        ' Once the connection is gone, scalars and inserts fail instead of giving 0 or nothing.
        db.CloseConnection(True, Nothing)
        Xunit.Assert.Throws(Of DataConnector.DataConnector.DbException)(Function() db.TranGetTranCount())
        Xunit.Assert.Throws(Of DataConnector.DataConnector.DbException)(Function() db.SQLRawInsert("Items", {"Name"}, {"Gone"}, Nothing, False, 20))
    End Sub

    ''' <summary>
    ''' Row callback that throws on the first row it receives; the end-of-result callback does
    ''' nothing.
    ''' </summary>
    Private Class FailingRowReader
        Implements DataConnector.DataConnector.IDbReader
        Public Sub ReaderResultComplete() Implements DataConnector.DataConnector.IDbReader.ReaderResultComplete
        End Sub
        Public Sub ReaderRowReaded(values() As Object, isLast As Boolean) Implements DataConnector.DataConnector.IDbReader.ReaderRowReaded
            Throw New InvalidOperationException("row refused")
        End Sub
    End Class

    <Xunit.Fact>
    Public Sub StatementErrorsFromOutsideTheServerOrAfterTheRowsFailTheStatement()
        Dim s = Session()
        ' SqlClient can't send a UInteger value: the insert fails instead of passing as done.
        Dim ins = s.ExecuteSimpleStmt.CommandInsert("Items", {P("Name", "Unsigned"), P("Qty", 3UI)}, True, 20)
        Xunit.Assert.NotNull(ins.Exception)
        Xunit.Assert.NotEqual(DataConnector.DataConnector.SqlStmtStateEnum.OK, ins.State)
        ' A server error after the first result set fails the select.
        Dim sel = s.ExecuteSimpleStmt.CommandSelect("SELECT Id FROM Items; RAISERROR('Stop', 17, 1)", 0, 20)
        Xunit.Assert.NotNull(sel.Exception)
        ' A foreign key violation carries its own state.
        Dim prep = s.CreateBatch(False, {})
        ' Parents is created empty, so any ParentId in Kids breaks the foreign key.
        prep.CommandNonQuery("CREATE TABLE Parents (Id int PRIMARY KEY)", 20)
        prep.CommandNonQuery("CREATE TABLE Kids (Id int PRIMARY KEY, ParentId int NOT NULL REFERENCES Parents (Id))", 20)
        Xunit.Assert.Equal(DataConnector.DataConnector.SqlStmtStateEnum.OK, prep.ExecuteBatch().State)
        prep.Close()
        ' ParentId 9 has no parent row, so the insert must come back with the ForeignKeyViolation
        ' state rather than a generic failure.
        Dim kid = s.ExecuteSimpleStmt.CommandInsert("Kids", {P("Id", 1), P("ParentId", 9)}, False, 20)
        Xunit.Assert.Equal(DataConnector.DataConnector.SqlStmtStateEnum.ForeignKeyViolation, kid.State)
        ' A statement on a lost connection fails the batch.
        s.SDb._gcn.Close()
        ' The batch is created after the session's connection was closed under it, so ExecuteBatch
        ' must report a state other than OK.
        Dim batch = s.CreateBatch(False, {})
        batch.CommandNonQuery("DELETE FROM Items WHERE Name = 'None'", 20)
        Xunit.Assert.NotEqual(DataConnector.DataConnector.SqlStmtStateEnum.OK, batch.ExecuteBatch().State)
        batch.Close()
        s.Close(True)
    End Sub
End Class
