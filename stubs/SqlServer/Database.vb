' Stands in for Microsoft SQL Server: the database side of one client connection - the SQLite file
' of the current database, transactions, stored procedures and the catalog views (sysobjects,
' syscolumns, INFORMATION_SCHEMA, sys.databases) computed from SQLite's own catalog.

Partial Friend Class SqlSession
    Public Shared DataFolder As String
    Private Shared nextSpid As Integer = 50
    Private Shared ReadOnly procCache As New Dictionary(Of String, Procedure)

    Public Db As SqliteConnection
    Public DbName As String
    Public ReadOnly Spid As Integer = Interlocked.Increment(nextSpid)
    Public TranCount As Integer
    Public NoCount As Boolean

    Public Shared Function DatabaseFile(name As String) As String
        For Each f In Directory.GetFiles(DataFolder, "*.db")
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    Public Shared Function OpenFile(file As String) As SqliteConnection
        Dim c As New SqliteConnection("Data Source=" & file & ";Pooling=False;Default Timeout=30")
        c.Open()
        Using cmd = c.CreateCommand()
            cmd.CommandText = "PRAGMA foreign_keys=ON; PRAGMA journal_mode=WAL; CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, source TEXT)"
            cmd.ExecuteNonQuery()
        End Using
        c.CreateFunction(Of Object, Object)("tsql_len", Function(a) If(IsNull(a), Nothing, CObj(CLng(SqlType.ToText(a).TrimEnd(" "c).Length))))
        ' DATALENGTH here gives two bytes per character for every string, including varchar text
        ' that SQL Server stores at one byte per character, and 8 for every other non-null value,
        ' where SQL Server gives the size of the value's type, such as 4 for an int.
        c.CreateFunction(Of Object, Object)("tsql_datalength", Function(a) If(IsNull(a), Nothing, CObj(CLng(If(TypeOf a Is Byte(), CType(a, Byte()).Length, If(TypeOf a Is String, CStr(a).Length * 2, 8))))))
        c.CreateFunction(Of Object, Object, Object)("tsql_left", Function(a, n) If(IsNull(a), Nothing, CObj(Left(SqlType.ToText(a), CInt(n)))))
        c.CreateFunction(Of Object, Object, Object)("tsql_right", Function(a, n) If(IsNull(a), Nothing, CObj(Right(SqlType.ToText(a), CInt(n)))))
        c.CreateFunction(Of Object, Object, Object)("tsql_charindex", Function(f, s) CharIndex(f, s, 1L))
        c.CreateFunction(Of Object, Object, Object, Object)("tsql_charindex", AddressOf CharIndex)
        c.CreateFunction(Of Object, Object)("tsql_datetime", Function(a) If(IsNull(a), Nothing, CObj(SqlType.ToText(SqlType.ToDate(a)))))
        c.CreateFunction(Of Object, Object)("tsql_date", Function(a) If(IsNull(a), Nothing, CObj(SqlType.ToText(SqlType.ToDate(a).Date))))
        c.CreateFunction(Of Object, Object, Object, Object)("dateadd", AddressOf DateAdd_)
        c.CreateFunction(Of Object, Object, Object, Object)("datediff", AddressOf DateDiff_)
        c.CreateFunction(Of Object)("newid", Function() Guid.NewGuid().ToString().ToUpperInvariant(), False)
        Return c
    End Function

    Private Shared Function IsNull(a As Object) As Boolean
        Return a Is Nothing OrElse TypeOf a Is DBNull
    End Function

    Private Shared Function CharIndex(f As Object, s As Object, start As Object) As Object
        If IsNull(f) OrElse IsNull(s) Then Return Nothing
        Dim st = Math.Max(0, CInt(start) - 1)
        Dim text = SqlType.ToText(s)
        If st > text.Length Then Return 0L
        Return CLng(text.IndexOf(SqlType.ToText(f), st, StringComparison.OrdinalIgnoreCase) + 1)
    End Function

    Private Shared Function DateAdd_(part As Object, n As Object, d As Object) As Object
        If IsNull(n) OrElse IsNull(d) Then Return Nothing
        Dim dt = SqlType.ToDate(d)
        Dim k = CDbl(n)
        Select Case CStr(part)
            Case "year", "yy", "yyyy" : dt = dt.AddYears(CInt(k))
            Case "month", "mm", "m" : dt = dt.AddMonths(CInt(k))
            Case "day", "dd", "d", "dayofyear", "dy" : dt = dt.AddDays(k)
            Case "week", "wk", "ww" : dt = dt.AddDays(7 * k)
            Case "hour", "hh" : dt = dt.AddHours(k)
            Case "minute", "mi", "n" : dt = dt.AddMinutes(k)
            Case "second", "ss", "s" : dt = dt.AddSeconds(k)
            ' A date part that is not listed above, including quarter, adds milliseconds here,
            ' whereas SQL Server's DATEADD rejects an unknown date part with an error.
            Case Else : dt = dt.AddMilliseconds(k)
        End Select
        Return SqlType.ToText(dt)
    End Function

    Private Shared Function DateDiff_(part As Object, a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        Dim x = SqlType.ToDate(a), y = SqlType.ToDate(b)
        Select Case CStr(part)
            Case "year", "yy", "yyyy" : Return CLng(y.Year - x.Year)
            Case "month", "mm", "m" : Return CLng((y.Year - x.Year) * 12 + y.Month - x.Month)
            Case "day", "dd", "d" : Return CLng((y.Date - x.Date).TotalDays)
            ' Hour, minute and second differences here are whole elapsed units rounded down, so
            ' 10:59 to 11:00 gives 0 hours, whereas SQL Server's DATEDIFF counts the boundaries
            ' crossed and gives 1.
            Case "hour", "hh" : Return CLng(Math.Floor((y - x).TotalHours))
            Case "minute", "mi", "n" : Return CLng(Math.Floor((y - x).TotalMinutes))
            Case "second", "ss", "s" : Return CLng(Math.Floor((y - x).TotalSeconds))
            ' Any other part, including week, gives the difference in milliseconds here, whereas
            ' SQL Server counts weeks for week and raises an error for an unknown part.
            Case Else : Return CLng((y - x).TotalMilliseconds)
        End Select
    End Function

    Public Sub UseDatabase(name As String)
        Dim f = DatabaseFile(name)
        If f Is Nothing Then Throw New SqlError(911, 16, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.", True)
        ' Changing database here rolls back an open transaction, whereas SQL Server's USE leaves
        ' the transaction open.
        If TranCount > 0 Then RollbackTran()
        If Db IsNot Nothing Then Db.Dispose()
        Db = OpenFile(f)
        DbName = Path.GetFileNameWithoutExtension(f)
    End Sub

    ''' <summary>Runs a SQLite call; SQLite's errors come out as the SQL Server errors that match them.</summary>
    Public Function Sqlite(Of T)(f As Func(Of T)) As T
        Try
            Return f()
        Catch ex As SqliteException
            Dim m = ex.Message
            Dim detail = If(m.Contains(": "), m.Substring(m.LastIndexOf(": ") + 2).TrimEnd("'"c, "."c), "")
            If m.Contains("UNIQUE constraint failed") OrElse m.Contains("PRIMARY KEY") Then
                ' Every UNIQUE or PRIMARY KEY failure becomes error 2627 with a PRIMARY KEY
                ' message here, whereas SQL Server names a UNIQUE constraint as such and reports a
                ' duplicate in a unique index as error 2601.
                Throw New SqlError(2627, 14, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object '" & detail.Split("."c)(0) & "'.")
            ElseIf m.Contains("FOREIGN KEY constraint failed") Then
                Throw New SqlError(547, 16, "The statement conflicted with a FOREIGN KEY constraint.")
            ElseIf m.Contains("NOT NULL constraint failed") Then
                Throw New SqlError(515, 16, "Cannot insert the value NULL into column '" & detail & "'; column does not allow nulls.")
            ElseIf m.Contains("no such table") Then
                Throw New SqlError(208, 16, "Invalid object name '" & detail & "'.", True)
            ElseIf m.Contains("no such column") Then
                Throw New SqlError(207, 16, "Invalid column name '" & detail & "'.", True)
            ElseIf m.Contains("already exists") Then
                Throw New SqlError(2714, 16, "There is already an object named '" & detail & "' in the database.")
            ElseIf ex.SqliteErrorCode = 5 OrElse ex.SqliteErrorCode = 6 Then
                Throw New SqlError(1205, 13, "Transaction was deadlocked on lock resources with another process and has been chosen as the deadlock victim. Rerun the transaction.")
            End If
            Throw New SqlError(102, 15, "Incorrect syntax: " & m, True)
        Catch ex As SqlError
            Throw
        Catch ex As Exception When ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is SqlError
            Throw ex.InnerException
        End Try
    End Function

    Private Sub Exec(sql As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            Sqlite(Function() cmd.ExecuteNonQuery())
        End Using
    End Sub

    Public Sub BeginTran()
        If TranCount = 0 Then Exec("BEGIN IMMEDIATE")
        TranCount += 1
    End Sub

    Public Sub CommitTran()
        If TranCount = 0 Then Throw New SqlError(3902, 16, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount -= 1
        If TranCount = 0 Then Exec("COMMIT")
    End Sub

    Public Sub RollbackTran()
        If TranCount = 0 Then Throw New SqlError(3903, 16, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount = 0
        Exec("ROLLBACK")
    End Sub

    Private Shared Function BareName(name As String) As String
        Dim n = name.Trim()
        If n.Contains("."c) Then n = n.Substring(n.LastIndexOf("."c) + 1)
        Return n.Trim("["c, "]"c)
    End Function

    Private Sub DefineProcedure(toks As List(Of Token), source As String, isAlter As Boolean)
        If toks(1).IsWord("or") Then
            toks.RemoveRange(1, 2)
            isAlter = True
        End If
        Dim proc = Parser.ParseProcedure(toks)
        If Not isAlter AndAlso FindProcedure(proc.Name) IsNot Nothing Then Throw New SqlError(2714, 16, "There is already an object named '" & proc.Name & "' in the database.")
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "INSERT OR REPLACE INTO __procs (name, source) VALUES (@n, @s)"
            cmd.Parameters.AddWithValue("@n", proc.Name)
            cmd.Parameters.AddWithValue("@s", source)
            Sqlite(Function() cmd.ExecuteNonQuery())
        End Using
    End Sub

    Private Sub DropProcedure(name As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "DELETE FROM __procs WHERE name = @n"
            cmd.Parameters.AddWithValue("@n", BareName(name))
            If cmd.ExecuteNonQuery() = 0 Then Throw New SqlError(3701, 11, "Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.")
        End Using
    End Sub

    Private Shared Function ParseCached(source As String) As Procedure
        SyncLock procCache
            Dim p As Procedure = Nothing
            If Not procCache.TryGetValue(source, p) Then
                Dim toks = Tokenize(source)
                If toks(1).IsWord("or") Then toks.RemoveRange(1, 2)
                p = Parser.ParseProcedure(toks)
                procCache(source) = p
            End If
            Return p
        End SyncLock
    End Function

    Public Function FindProcedure(name As String) As Procedure
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "SELECT source FROM __procs WHERE name = @n"
            cmd.Parameters.AddWithValue("@n", BareName(name))
            Dim src = cmd.ExecuteScalar()
            Return If(src Is Nothing, Nothing, ParseCached(CStr(src)))
        End Using
    End Function

    ''' <summary>OBJECT_ID('name') / OBJECT_ID('tempdb..#name').</summary>
    Public Function ObjectId(name As String) As Integer?
        Dim temp = name.StartsWith("tempdb", StringComparison.OrdinalIgnoreCase)
        Dim bare = BareName(name)
        If temp OrElse bare.StartsWith("#") Then
            Using cmd = Db.CreateCommand()
                cmd.CommandText = "SELECT rowid FROM temp.sqlite_master WHERE type = 'table' AND name = @n COLLATE NOCASE"
                cmd.Parameters.AddWithValue("@n", bare)
                Dim id = cmd.ExecuteScalar()
                Return If(id Is Nothing, Nothing, CType(-CInt(CLng(id)), Integer?))
            End Using
        End If
        Dim o = ReadCatalog(Db).FirstOrDefault(Function(x) String.Equals(x.Name, bare, StringComparison.OrdinalIgnoreCase))
        Return If(o Is Nothing, Nothing, CType(o.Id, Integer?))
    End Function

    Friend Class CatalogObject
        Public Id As Integer
        Public Name As String
        Public XType As String
        Public Columns As New List(Of CatalogColumn)
    End Class

    Friend Class CatalogColumn
        Public Name As String
        Public Type As SqlType
        Public Nullable As Boolean
        Public Identity As Boolean
        Public IsOutput As Boolean
    End Class

    ''' <summary>Tables (from sqlite_master and table_info) and procedures (from __procs) of a database.</summary>
    Private Shared Function ReadCatalog(c As SqliteConnection) As List(Of CatalogObject)
        Dim res As New List(Of CatalogObject)
        Using cmd = c.CreateCommand()
            cmd.CommandText = "SELECT rowid, name, sql FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND substr(name, 1, 2) <> '__' ORDER BY rowid"
            Using r = cmd.ExecuteReader()
                While r.Read()
                    res.Add(New CatalogObject With {.Id = CInt(r.GetInt64(0)), .Name = r.GetString(1), .XType = If(r.IsDBNull(2), "", r.GetString(2))})
                End While
            End Using
            For Each o In res
                Dim sql = o.XType
                o.XType = "U"
                cmd.CommandText = "SELECT name, type, ""notnull"", pk FROM pragma_table_info(@t)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@t", o.Name)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim ident = r.GetInt64(3) > 0 AndAlso r.GetString(1) = "INTEGER" AndAlso sql.ToUpperInvariant().Contains("AUTOINCREMENT")
                        o.Columns.Add(New CatalogColumn With {.Name = r.GetString(0), .Type = If(SqlType.Parse(r.GetString(1)), New SqlType("nvarchar", -1)), .Nullable = r.GetInt64(2) = 0 AndAlso Not ident, .Identity = ident})
                    End While
                End Using
            Next
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT rowid, source FROM __procs ORDER BY name"
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim p = ParseCached(r.GetString(1))
                    Dim o As New CatalogObject With {.Id = 1000000 + CInt(r.GetInt64(0)), .Name = p.Name, .XType = "P"}
                    For Each pp In p.Params
                        o.Columns.Add(New CatalogColumn With {.Name = pp.Name, .Type = pp.Type, .Nullable = True, .IsOutput = pp.IsOutput})
                    Next
                    res.Add(o)
                End While
            End Using
        End Using
        Return res
    End Function

    ''' <summary>Fills a per-connection temp table with catalog rows and returns its name.</summary>
    Private Function FillTemp(name As String, columns As String, rows As IEnumerable(Of Object())) As String
        Exec("CREATE TEMP TABLE IF NOT EXISTS [" & name & "] (" & columns & ")")
        Exec("DELETE FROM temp.[" & name & "]")
        Dim n = columns.Split(","c).Length
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "INSERT INTO temp.[" & name & "] VALUES (" & String.Join(",", Enumerable.Range(0, n).Select(Function(i) "@v" & i)) & ")"
            For Each row In rows
                cmd.Parameters.Clear()
                For i = 0 To n - 1
                    cmd.Parameters.AddWithValue("@v" & i, SqlType.ToSqlite(row(i)))
                Next
                cmd.ExecuteNonQuery()
            Next
        End Using
        Return name
    End Function

    ''' <summary>The temp table that serves a catalog view: INFORMATION_SCHEMA.ROUTINES/PARAMETERS,
    ''' sys.databases, [db]..sysobjects, [db]..syscolumns. Other [db]..table names the table itself.</summary>
    Public Function CatalogTable(name As String, qualifier As String) As String
        Dim n = name.ToLowerInvariant()
        Dim q = If(qualifier, "").ToLowerInvariant()
        If q = "sys" AndAlso n = "databases" Then
            ' database_id here is the file's position in name order, with master first, so ids
            ' shift when a database file is added, whereas SQL Server keeps the id that a database
            ' was given when it was created.
            Dim files = Directory.GetFiles(DataFolder, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(f) If(f = "master", "", f)).ToList()
            Return FillTemp("__sys_databases", "name nvarchar(128) COLLATE NOCASE, database_id int", files.Select(Function(f, i) New Object() {f, i + 1}))
        End If
        If q = "information_schema" Then
            Dim procs = ReadCatalog(Db).Where(Function(o) o.XType = "P").ToList()
            If n = "routines" Then
                Return FillTemp("__is_routines", "ROUTINE_CATALOG nvarchar(128), ROUTINE_SCHEMA nvarchar(128), ROUTINE_NAME nvarchar(128) COLLATE NOCASE, SPECIFIC_CATALOG nvarchar(128), SPECIFIC_SCHEMA nvarchar(128), SPECIFIC_NAME nvarchar(128) COLLATE NOCASE, ROUTINE_TYPE nvarchar(20)",
                                procs.Select(Function(o) New Object() {DbName, "dbo", o.Name, DbName, "dbo", o.Name, "PROCEDURE"}))
            End If
            If n = "parameters" Then
                Dim rows As New List(Of Object())
                For Each o In procs
                    For i = 0 To o.Columns.Count - 1
                        Dim t = o.Columns(i).Type
                        Dim numeric = {"int", "tinyint", "smallint", "bigint", "decimal", "numeric", "float"}.Contains(t.Name)
                        rows.Add(New Object() {DbName, "dbo", o.Name, i + 1, If(o.Columns(i).IsOutput, "INOUT", "IN"), "NO", o.Columns(i).Name, t.Name,
                            If(t.IsChar OrElse t.IsBinary, CObj(t.Length), Nothing), If(numeric, CObj(CByte(If(t.Name = "float", 53, t.Precision))), Nothing), If(numeric, CObj(t.Scale), Nothing)})
                    Next
                Next
                Return FillTemp("__is_parameters", "SPECIFIC_CATALOG nvarchar(128), SPECIFIC_SCHEMA nvarchar(128), SPECIFIC_NAME nvarchar(128) COLLATE NOCASE, ORDINAL_POSITION int, PARAMETER_MODE nvarchar(10), IS_RESULT nvarchar(10), PARAMETER_NAME nvarchar(128), DATA_TYPE nvarchar(128), CHARACTER_MAXIMUM_LENGTH int, NUMERIC_PRECISION tinyint, NUMERIC_SCALE int", rows)
            End If
        End If
        If n = "sysobjects" OrElse n = "syscolumns" Then
            Dim dbn = If(qualifier, DbName)
            Dim objs As List(Of CatalogObject)
            If String.Equals(dbn, DbName, StringComparison.OrdinalIgnoreCase) Then
                objs = ReadCatalog(Db)
            Else
                Dim f = DatabaseFile(dbn)
                If f Is Nothing Then Throw New SqlError(911, 16, "Database '" & dbn & "' does not exist. Make sure that the name is entered correctly.", True)
                Using c = OpenFile(f)
                    objs = ReadCatalog(c)
                End Using
            End If
            If n = "sysobjects" Then
                Return FillTemp("__sysobjects_" & dbn.ToLowerInvariant(), "id int, name nvarchar(128) COLLATE NOCASE, xtype nchar(2), type nchar(2)",
                                objs.Select(Function(o) New Object() {o.Id, o.Name, o.XType, o.XType}))
            End If
            Dim rows As New List(Of Object())
            For Each o In objs
                For i = 0 To o.Columns.Count - 1
                    Dim c = o.Columns(i)
                    Dim prec = If(c.Type.IsChar OrElse c.Type.IsBinary, c.Type.Length, c.Type.Precision)
                    rows.Add(New Object() {o.Id, c.Name, CByte(c.Type.XType), CShort(c.Type.XType), CShort(i + 1), CShort(prec), c.Type.Scale, 0, If(c.IsOutput, 1, 0), If(c.Nullable, 1, 0), CByte(If(c.Identity, &H80, 0) Or If(c.Nullable, 8, 0))})
                Next
            Next
            Return FillTemp("__syscolumns_" & dbn.ToLowerInvariant(), "id int, name nvarchar(128) COLLATE NOCASE, xtype tinyint, xusertype smallint, colorder smallint, prec smallint, scale int, iscomputed int, isoutparam int, isnullable int, status tinyint", rows)
        End If
        If qualifier IsNot Nothing AndAlso String.Equals(qualifier, DbName, StringComparison.OrdinalIgnoreCase) Then Return name
        ' A table qualified with another database's name ends here with error 208, whereas SQL
        ' Server reads the table from that database.
        Throw New SqlError(208, 16, "Invalid object name '" & If(qualifier Is Nothing, "", qualifier & ".") & name & "'.", True)
    End Function
End Class
