''' <summary>
''' Starts the SQL Server stand-in (bin/SqlServer.exe) once on a free loopback port with a temporary
''' data folder, installs the given T-SQL script into database <see cref="Database"/> and stops it
''' at the end.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public Const User As String = "tester"
    Public Const Password As String = "Heslo.123"
    Public Const Database As String = "StandInTest"
    ''' <summary>
    ''' The program's database, installed from 002_JallevexDataBox2/sql/JallevexDS.sql.
    ''' </summary>
    Public Const JallevexDb As String = "JallevexDS"
    ''' <summary>
    ''' Chosen once in the constructor; Server and Dispose use these values for the whole life of
    ''' the fixture.
    ''' </summary>
    Public ReadOnly Port As Integer
    Public ReadOnly DataFolder As String
    Private ReadOnly _server As Diagnostics.Process

    Public Const Script As String =
"CREATE TABLE Items (Id int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, Code nvarchar(10) NULL, Qty tinyint NULL, Active bit NOT NULL DEFAULT 1, Made datetime NULL, Data varbinary(max) NULL)
GO
CREATE PROCEDURE ItemAdd
    @Name nvarchar(50),
    @Qty tinyint,
    @NewId int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Items WHERE Name = @Name)
    BEGIN
        RAISERROR('Item %s exists', 16, 1, @Name)
        RETURN 1
    END
    INSERT INTO Items (Name, Qty, Made) VALUES (@Name, @Qty, getdate())
    SET @NewId = scope_identity()
    PRINT 'added ' + @Name
    SELECT Id, Name, Qty, Active, Made FROM Items WHERE Id = @NewId
    SELECT COUNT(*) AS Total FROM Items
    RETURN 0
END
GO
CREATE PROCEDURE ItemFail
    @Name nvarchar(50)
AS
    RAISERROR('Refused: %s', 16, 1, @Name)
    RETURN 11
GO
"

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries until the folder holding BackEnd.sln is found. TrimEnd
        ' is needed because GetDirectoryName on a path ending in a separator returns the same
        ' folder.
        While Not IO.File.Exists(IO.Path.Combine(root, "BackEnd.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        ' A new GUID per fixture keeps parallel or leftover runs from sharing a data folder.
        DataFolder = IO.Path.Combine(IO.Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(DataFolder)
        Dim scriptFile = IO.Path.Combine(DataFolder, "test.sql")
        IO.File.WriteAllText(scriptFile, Script)
        ' Port 0 lets the system pick a free loopback port. The listener is stopped at once so the
        ' server can bind that port itself.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' The server is given its port, data folder and login as user:password. Two scripts are
        ' passed as name=file pairs: the test script for Database and the repository's SQL file
        ' for JallevexDb.
        Dim psi As New Diagnostics.ProcessStartInfo("mono", String.Format("""{0}"" --port {1} --data ""{2}"" --login {3}:{4} --script {5}=""{6}"" --script {7}=""{8}""",
            IO.Path.Combine(root, "bin", "SqlServer.exe"), Port, DataFolder, User, Password, Database, scriptFile,
            JallevexDb, IO.Path.Combine(root, "002_JallevexDataBox2", "sql", "JallevexDS.sql"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        _server = Diagnostics.Process.Start(psi)
        Dim lines As New Text.StringBuilder
        ' Blocks until a line starting with "Listening" shows the server is ready. If output ends
        ' first, the collected lines go into the exception.
        Do
            Dim line = _server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("SqlServer.exe did not start: " & lines.ToString())
            lines.AppendLine(line)
            If line.StartsWith("Listening") Then Exit Do
        Loop
        ' Keeps reading the rest of the output so the redirected pipe cannot fill and stall the
        ' server. The thread is a background thread, so it does not keep the test process alive.
        Dim drain As New Threading.Thread(Sub() _server.StandardOutput.ReadToEnd()) With {.IsBackground = True}
        drain.Start()
    End Sub

    Public ReadOnly Property Server As String
        Get
            ' Uses the host-comma-port form that SqlClient connection strings expect.
            Return "127.0.0.1," & Port
        End Get
    End Property

    ''' <summary>
    ''' Runs a check or test data on a database of the stand-in, with values as @p0, @p1, …
    ''' </summary>
    Public Shared Function Scalar(connectionString As String, text As String, ParamArray values As Object()) As Object
        Using c As New Data.SqlClient.SqlConnection(connectionString), cmd As New Data.SqlClient.SqlCommand(text, c)
            For i = 0 To values.Length - 1
                ' Values are bound in order, so the first value is @p0, the next @p1, and so on.
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            c.Open()
            ' ExecuteScalar returns the first column of the first row, or Nothing if no rows come
            ' back.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill fails if the process has already exited. Those errors, and any from removing the
        ' folder, are ignored so that disposal itself never fails.
        Try
            _server.Kill()
            _server.WaitForExit(5000)
        Catch
        End Try
        Try
            IO.Directory.Delete(DataFolder, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Test classes marked Collection("SqlServer") share one SqlServerFixture instance, and xUnit does
''' not run tests of the same collection in parallel.
''' </summary>
<Xunit.CollectionDefinition("SqlServer")>
Public Class SqlServerCollection
    Implements Xunit.ICollectionFixture(Of SqlServerFixture)
End Class
