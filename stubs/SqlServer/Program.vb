' Stands in for Microsoft SQL Server: a console program that listens on a loopback TCP port, speaks
' TDS 7.4 to System.Data.SqlClient and keeps each database in a SQLite file.
'
' Usage:
'   mono SqlServer.exe --port 14330 --data <folder> --login <user>:<password>
'                      [--script <Database>=<file.sql>]...
'   --port    loopback port to listen on (127.0.0.1)
'   --data    folder of the databases: one SQLite file <name>.db per database (master.db is made
'             at start; sys.databases lists the files)
'   --login   the one SQL login accepted; any other gets error 18456 "Login failed"
'   --script  T-SQL script (batches separated by GO lines) run into the named database when that
'             database's file does not exist yet; delete the file to install the script again.
'             May be given more than once.
' It prints "Listening on 127.0.0.1:<port>" when ready and runs until stopped.

Module Program
    Function Main(args As String()) As Integer
        Dim port = 14330
        Dim scripts As New List(Of KeyValuePair(Of String, String))
        SqlSession.DataFolder = "data"
        TdsConnection.User = "sa"
        TdsConnection.Password = ""
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i).ToLowerInvariant()
                Case "--port" : port = CInt(args(i + 1))
                Case "--data" : SqlSession.DataFolder = args(i + 1)
                Case "--login"
                    Dim c = args(i + 1).IndexOf(":"c)
                    TdsConnection.User = args(i + 1).Substring(0, c)
                    TdsConnection.Password = args(i + 1).Substring(c + 1)
                Case "--script"
                    Dim e = args(i + 1).IndexOf("="c)
                    scripts.Add(New KeyValuePair(Of String, String)(args(i + 1).Substring(0, e), args(i + 1).Substring(e + 1)))
                Case Else
                    Console.Error.WriteLine("Unknown option " & args(i))
                    Return 2
            End Select
        Next
        SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_sqlite3())
        Directory.CreateDirectory(SqlSession.DataFolder)
        SqlSession.OpenFile(Path.Combine(SqlSession.DataFolder, "master.db")).Dispose()
        Dim failed = False
        For Each sc In scripts
            If SqlSession.DatabaseFile(sc.Key) IsNot Nothing Then Continue For
            SqlSession.OpenFile(Path.Combine(SqlSession.DataFolder, sc.Key & ".db")).Dispose()
            If Not RunScript(sc.Key, sc.Value) Then failed = True
        Next
        If failed Then Return 1

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim t As New Thread(AddressOf New TdsConnection(client).Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    ''' <summary>Runs a script's batches (split at GO lines) into a database; prints its messages.</summary>
    Private Function RunScript(db As String, file As String) As Boolean
        Dim session As New SqlSession With {.Output = New ResultWriter With {.Log = Console.Out}}
        session.UseDatabase(db)
        Dim batches = Text.RegularExpressions.Regex.Split(IO.File.ReadAllText(file), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim ok = True
        For Each b In batches
            If b.Trim() = "" Then Continue For
            session.RunBatch(b, New Scope)
            If session.Output.HadError Then ok = False
            session.Output.Clear()
        Next
        If session.TranCount > 0 Then session.CommitTran()
        session.Db.Dispose()
        Console.WriteLine("Script " & file & " ran into " & db & If(ok, "", " with errors"))
        Return ok
    End Function
End Module
