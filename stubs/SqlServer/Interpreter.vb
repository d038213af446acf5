' Stands in for Microsoft SQL Server: parses T-SQL batches and procedures into statements and runs
' them (variables, control flow, RAISERROR/PRINT, procedure calls), handing each query to SQLite.

Friend Class Stmt
    Public Kind As String
    Public Toks As New List(Of Token)
    Public Body As New List(Of Stmt)
    Public ElsePart As Stmt
    Public Line As Integer
End Class

Friend Class Variable
    Public Name As String
    Public Type As SqlType
    Public Value As Object
End Class

Friend Class ProcParam
    Public Name As String
    Public Type As SqlType
    Public DefaultToks As List(Of Token)
    Public IsOutput As Boolean
End Class

Friend Class Procedure
    Public Name As String
    Public Params As New List(Of ProcParam)
    Public Body As List(Of Stmt)
End Class

''' <summary>Variables and @@ values of one batch or one procedure call.</summary>
Friend Class Scope
    Public Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Public RowCount As Integer
    Public LastError As Integer
    Public ReturnValue As Integer
    Public ProcName As String = ""
    Public InProc As Boolean

    Public Function Lookup(name As String) As Variable
        Dim v As Variable = Nothing
        If Vars.TryGetValue(name, v) Then Return v
        Throw New SqlError(137, 15, "Must declare the scalar variable """ & name & """.", True)
    End Function

    Public Function VarType(name As String) As SqlType
        Dim v As Variable = Nothing
        Return If(Vars.TryGetValue(name, v), v.Type, Nothing)
    End Function

    Public Sub Declare_(name As String, type As SqlType, value As Object)
        If Vars.ContainsKey(name) Then Throw New SqlError(134, 15, "The variable name '" & name & "' has already been declared.", True)
        Vars(name) = New Variable With {.Name = name, .Type = type, .Value = type.Coerce(value)}
    End Sub
End Class

Friend Enum Flow
    Normal
    Break
    [Continue]
    [Return]
End Enum

''' <summary>Splits a token list into statements.</summary>
Friend Class Parser
    Private ReadOnly toks As List(Of Token)
    Private p As Integer

    Private Shared ReadOnly Starts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "select", "insert", "update", "delete", "declare", "set", "if", "else", "while", "begin", "end", "return",
        "raiserror", "print", "exec", "execute", "create", "drop", "truncate", "alter", "commit", "rollback", "use",
        "break", "continue", "save"}

    Public Sub New(toks As List(Of Token), Optional start As Integer = 0)
        Me.toks = toks
        p = start
    End Sub

    Private Function Peek(Optional o As Integer = 0) As Token
        Return If(p + o < toks.Count, toks(p + o), Nothing)
    End Function

    Public Function ParseAll() As List(Of Stmt)
        Dim res As New List(Of Stmt)
        While p < toks.Count
            If toks(p).IsOp(";") Then p += 1 : Continue While
            res.Add(ParseStmt())
        End While
        Return res
    End Function

    Private Function IsStart(t As Token) As Boolean
        Return t IsNot Nothing AndAlso t.Kind = TK.Ident AndAlso Starts.Contains(t.Text)
    End Function

    ''' <summary>Reads tokens up to the start of the next statement.</summary>
    Private Function ReadRest(kind As String) As List(Of Token)
        Dim res As New List(Of Token)
        Dim depth = 0, caseDepth = 0
        Dim seenSet = False, seenRows = False
        While p < toks.Count
            Dim t = toks(p)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 Then
                If t.IsOp(";") Then Exit While
                If t.IsWord("case") Then caseDepth += 1
                If caseDepth = 0 AndAlso res.Count > 0 AndAlso IsStart(t) Then
                    Dim prev = res(res.Count - 1)
                    Dim goesOn = False
                    If t.IsWord("select") AndAlso (prev.IsWord("union", "all", "except", "intersect") OrElse (kind = "insert" AndAlso Not seenRows)) Then goesOn = True
                    If t.IsWord("set") AndAlso kind = "update" AndAlso Not seenSet Then goesOn = True
                    If t.IsWord("update") AndAlso prev.IsWord("for") Then goesOn = True
                    If Not goesOn Then Exit While
                End If
                If t.IsWord("end") AndAlso caseDepth > 0 Then caseDepth -= 1
                If t.IsWord("set") Then seenSet = True
                If t.IsWord("values", "select") AndAlso res.Count > 0 Then seenRows = True
            ElseIf t.IsWord("case") Then
                caseDepth += 1
            ElseIf t.IsWord("end") AndAlso caseDepth > 0 Then
                caseDepth -= 1
            End If
            res.Add(t)
            p += 1
        End While
        Return res
    End Function

    Public Function ParseStmt() As Stmt
        Dim t = toks(p)
        Dim s As New Stmt With {.Line = t.Line}
        If t.Kind <> TK.Ident Then Throw New SqlError(102, 15, "Incorrect syntax near '" & t.Text & "'.", True)
        Dim w = t.Text.ToLowerInvariant()
        Select Case w
            Case "begin"
                If Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("tran", "transaction") Then
                    p += 2
                    If Peek() IsNot Nothing AndAlso (Peek().Kind = TK.Var OrElse (Peek().IsName AndAlso Not IsStart(Peek()))) Then p += 1
                    s.Kind = "begintran"
                    Return s
                End If
                p += 1
                s.Kind = "block"
                While p < toks.Count AndAlso Not toks(p).IsWord("end")
                    If toks(p).IsOp(";") Then p += 1 : Continue While
                    s.Body.Add(ParseStmt())
                End While
                If p >= toks.Count Then Throw New SqlError(102, 15, "Incorrect syntax near 'BEGIN': END is missing.", True)
                p += 1
            Case "if", "while"
                p += 1
                s.Kind = w
                s.Toks = ReadRest("cond")
                While Peek() IsNot Nothing AndAlso Peek().IsOp(";") : p += 1 : End While
                s.Body.Add(ParseStmt())
                If w = "if" Then
                    Dim q = p
                    While q < toks.Count AndAlso toks(q).IsOp(";") : q += 1 : End While
                    If q < toks.Count AndAlso toks(q).IsWord("else") Then
                        p = q + 1
                        s.ElsePart = ParseStmt()
                    End If
                End If
            Case "commit", "rollback"
                p += 1
                s.Kind = w
                If Peek() IsNot Nothing AndAlso Peek().IsWord("tran", "transaction", "work") Then p += 1
                If Peek() IsNot Nothing AndAlso (Peek().Kind = TK.Var OrElse (Peek().IsName AndAlso Not IsStart(Peek()))) Then p += 1
            Case "break", "continue"
                p += 1
                s.Kind = w
            Case "declare", "set", "print", "return", "raiserror", "exec", "execute", "use"
                p += 1
                s.Kind = If(w = "execute", "exec", w)
                s.Toks = ReadRest(w)
            Case "select", "insert", "update", "delete", "create", "drop", "truncate", "alter"
                s.Kind = "sql"
                s.Toks = ReadRest(w)
            ' SAVE is listed in Starts but has no case here, so SAVE TRAN fails with error 102,
            ' whereas SQL Server accepts it and sets a savepoint.
            Case Else
                Throw New SqlError(102, 15, "Incorrect syntax near '" & t.Text & "'.", True)
        End Select
        Return s
    End Function

    ''' <summary>CREATE PROCEDURE name [(] @p type [= default] [OUTPUT], ... [)] AS body</summary>
    Public Shared Function ParseProcedure(toks As List(Of Token)) As Procedure
        Dim proc As New Procedure
        Dim i = 2
        While toks(i + 1).IsOp(".") : i += 2 : End While
        proc.Name = toks(i).Text
        i += 1
        Dim asAt = i
        Dim depth = 0
        While asAt < toks.Count AndAlso Not (depth = 0 AndAlso toks(asAt).IsWord("as"))
            If toks(asAt).IsOp("(") Then depth += 1
            If toks(asAt).IsOp(")") Then depth -= 1
            asAt += 1
        End While
        Dim head = toks.GetRange(i, asAt - i)
        If head.Count > 0 AndAlso head(0).IsOp("(") Then head = head.GetRange(1, head.Count - 2)
        Dim withAt = head.FindIndex(Function(x) x.IsWord("with"))
        ' WITH options such as RECOMPILE or EXECUTE AS are cut off and have no effect in this
        ' stub, while SQL Server applies them to the procedure.
        If withAt >= 0 Then head = head.GetRange(0, withAt)
        For Each part In SplitTop(head)
            If part.Count = 0 Then Continue For
            Dim pp As New ProcParam With {.Name = part(0).Text}
            Dim k = 1
            If part(k).IsWord("as") Then k += 1
            pp.Type = ReadType(part, k)
            If k < part.Count AndAlso part(k).IsOp("=") Then
                Dim e = k + 1
                While e < part.Count AndAlso Not part(e).IsWord("out", "output", "readonly") : e += 1 : End While
                pp.DefaultToks = part.GetRange(k + 1, e - k - 1)
                k = e
            End If
            If k < part.Count AndAlso part(k).IsWord("out", "output") Then pp.IsOutput = True
            proc.Params.Add(pp)
        Next
        proc.Body = New Parser(toks, asAt + 1).ParseAll()
        Return proc
    End Function
End Class

Partial Friend Class SqlSession
    Public Output As ResultWriter

    ''' <summary>Runs a T-SQL batch; errors go to the client as ERROR tokens.</summary>
    Public Sub RunBatch(sql As String, scope As Scope)
        Try
            Dim toks = Tokenize(sql)
            If toks.Count = 0 Then Return
            Dim k = 0
            If toks(0).IsWord("create", "alter") AndAlso toks.Count > 1 AndAlso toks(1).IsWord("proc", "procedure") Then
                DefineProcedure(toks, sql.Substring(toks(0).Pos), toks(0).IsWord("alter"))
                Return
            End If
            Dim stmts = New Parser(toks).ParseAll()
            RunList(stmts, scope)
        Catch ex As AbortBatch
        Catch ex As SqlError
            Report(ex, scope, 1)
        End Try
    End Sub

    Private Sub Report(ex As SqlError, scope As Scope, line As Integer)
        scope.LastError = ex.Number
        Output.Message(ex.Number, ex.Severity, ex.State, ex.Message, scope.ProcName, line)
    End Sub

    Private Function RunList(stmts As List(Of Stmt), scope As Scope) As Flow
        For Each s In stmts
            Dim f = RunStmt(s, scope)
            If f <> Flow.Normal Then Return f
        Next
        Return Flow.Normal
    End Function

    Private Function RunStmt(s As Stmt, scope As Scope) As Flow
        Try
            Select Case s.Kind
                Case "block" : Return RunList(s.Body, scope)
                Case "if"
                    If Condition(s.Toks, scope) Then Return RunStmt(s.Body(0), scope)
                    If s.ElsePart IsNot Nothing Then Return RunStmt(s.ElsePart, scope)
                Case "while"
                    While Condition(s.Toks, scope)
                        Dim f = RunStmt(s.Body(0), scope)
                        If f = Flow.Break Then Exit While
                        If f = Flow.Return Then Return f
                    End While
                Case "break" : Return Flow.Break
                Case "continue" : Return Flow.Continue
                Case "begintran" : BeginTran()
                Case "commit" : CommitTran()
                Case "rollback" : RollbackTran()
                Case "return"
                    If s.Toks.Count > 0 Then scope.ReturnValue = CInt(New SqlType("int").Coerce(Evaluate(s.Toks, scope)))
                    Return Flow.Return
                Case "declare" : RunDeclare(s.Toks, scope)
                Case "set" : RunSet(s.Toks, scope)
                Case "print"
                    Output.Message(0, 0, 1, SqlType.ToText(If(Evaluate(s.Toks, scope), "")), scope.ProcName, s.Line)
                Case "raiserror" : RunRaiserror(s, scope)
                Case "exec" : RunExec(s.Toks, scope)
                Case "use"
                    UseDatabase(s.Toks(0).Text)
                Case "sql" : RunSql(s.Toks, scope)
            End Select
            If s.Kind <> "raiserror" Then scope.LastError = 0
        Catch ex As SqlError
            Report(ex, scope, s.Line)
            If ex.AbortsBatch Then Throw New AbortBatch
        End Try
        Return Flow.Normal
    End Function

    Private Function MakeCommand(sql As String, tr As Translator, scope As Scope) As SqliteCommand
        Dim cmd = Db.CreateCommand()
        cmd.CommandText = sql
        For Each v In tr.UsedVars
            cmd.Parameters.AddWithValue(v, SqlType.ToSqlite(scope.Lookup(v).Value))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a one-value query (SELECT expr) and returns its value as SQLite gives it.</summary>
    Public Function Evaluate(expr As List(Of Token), scope As Scope) As Object
        Dim tr As New Translator(Me, scope)
        Dim sql = "SELECT " & tr.Translate(expr)
        Using cmd = MakeCommand(sql, tr, scope)
            Dim v = Sqlite(Function() cmd.ExecuteScalar())
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Using
    End Function

    Private Function Condition(toks As List(Of Token), scope As Scope) As Boolean
        Dim e As New List(Of Token)
        e.Add(New Token With {.Kind = TK.Ident, .Text = "CASE"})
        e.Add(New Token With {.Kind = TK.Ident, .Text = "WHEN"})
        e.AddRange(toks)
        e.Add(New Token With {.Kind = TK.Ident, .Text = "THEN"})
        e.Add(New Token With {.Kind = TK.Num, .Text = "1"})
        e.Add(New Token With {.Kind = TK.Ident, .Text = "ELSE"})
        e.Add(New Token With {.Kind = TK.Num, .Text = "0"})
        e.Add(New Token With {.Kind = TK.Ident, .Text = "END"})
        Return CLng(Evaluate(e, scope)) = 1
    End Function

    Private Sub RunDeclare(toks As List(Of Token), scope As Scope)
        For Each part In SplitTop(toks)
            Dim k = 1
            If part(k).IsWord("as") Then k += 1
            Dim t = ReadType(part, k)
            Dim v As Object = Nothing
            If k < part.Count AndAlso part(k).IsOp("=") Then v = Evaluate(part.GetRange(k + 1, part.Count - k - 1), scope)
            scope.Declare_(part(0).Text, t, v)
        Next
    End Sub

    Private Sub RunSet(toks As List(Of Token), scope As Scope)
        If toks.Count = 0 Then Return
        If toks(0).Kind <> TK.Var Then
            If toks(0).IsWord("nocount") Then NoCount = toks(1).IsWord("on")
            Return ' session options (ANSI_NULLS, XACT_ABORT, transaction isolation level, ...) change nothing here
        End If
        Dim v = scope.Lookup(toks(0).Text)
        Dim op = toks(1).Text
        Dim expr = toks.GetRange(2, toks.Count - 2)
        If op <> "=" Then
            expr.Insert(0, New Token With {.Kind = TK.Op, .Text = op.Substring(0, 1)})
            expr.Insert(0, toks(0))
        End If
        v.Value = v.Type.Coerce(Evaluate(expr, scope))
    End Sub

    Private Sub RunRaiserror(s As Stmt, scope As Scope)
        Dim toks = s.Toks
        Dim e = CloseParen(toks, 0)
        Dim args = SplitTop(toks.GetRange(1, e - 1)).Select(Function(a) Evaluate(a, scope)).ToList()
        Dim msg As String
        Dim number = 50000
        If TypeOf args(0) Is String Then
            msg = CStr(args(0))
            Dim ai = 3
            ' Flags, width and precision are matched but then dropped, and %x, %X and %o print the
            ' value as ToText gives it. SQL Server pads and truncates by width and precision and
            ' prints hex or octal for those specifiers.
            msg = Text.RegularExpressions.Regex.Replace(msg, "%[-+ #0]*\d*(\.\d+)?(I64)?[sdiuxXo%]",
                Function(m)
                    If m.Value = "%%" Then Return "%"
                    If ai >= args.Count Then Return "(null)"
                    ai += 1
                    Return If(args(ai - 1) Is Nothing, "(null)", SqlType.ToText(args(ai - 1)))
                End Function)
        Else
            ' A numeric message id gets the fixed text "Error n" here. SQL Server looks the id up
            ' in sys.messages and raises its own error when the id is not defined there.
            number = CInt(args(0))
            msg = "Error " & number
        End If
        Dim sev = CInt(args(1))
        Dim state = CInt(args(2))
        Output.Message(number, sev, state, msg, scope.ProcName, s.Line)
        scope.LastError = If(sev > 10, number, 0)
    End Sub

    ''' <summary>EXEC [@ret =] proc [@name =] value [OUTPUT], ...; EXEC (string)</summary>
    Private Sub RunExec(toks As List(Of Token), scope As Scope)
        If toks(0).IsOp("(") Then
            RunBatch(SqlType.ToText(Evaluate(toks.GetRange(1, CloseParen(toks, 0) - 1), scope)), New Scope)
            Return
        End If
        Dim retVar As Variable = Nothing
        Dim k = 0
        If toks(0).Kind = TK.Var AndAlso toks.Count > 1 AndAlso toks(1).IsOp("=") Then retVar = scope.Lookup(toks(0).Text) : k = 2
        Dim name = toks(k).Text
        k += 1
        While k + 1 < toks.Count AndAlso toks(k).IsOp(".") : name = toks(k + 1).Text : k += 2 : End While
        Dim args As New List(Of CallArg)
        For Each part In SplitTop(toks.GetRange(k, toks.Count - k))
            If part.Count = 0 Then Continue For
            Dim a As New CallArg
            If part.Count > 2 AndAlso part(0).Kind = TK.Var AndAlso part(1).IsOp("=") Then a.Name = part(0).Text : part = part.GetRange(2, part.Count - 2)
            If part(part.Count - 1).IsWord("out", "output") Then
                part = part.GetRange(0, part.Count - 1)
                a.OutVar = scope.Lookup(part(0).Text)
                a.IsOutput = True
            End If
            If part.Count = 1 AndAlso part(0).IsWord("default") Then a.IsDefault = True Else a.Value = Evaluate(part, scope)
            args.Add(a)
        Next
        Dim ret = CallProcedure(name, args)
        For Each a In args
            If a.OutVar IsNot Nothing Then a.OutVar.Value = a.OutVar.Type.Coerce(a.Value)
        Next
        If retVar IsNot Nothing Then retVar.Value = ret
    End Sub

    ''' <summary>Binds the arguments (by name, else by position), runs the body and returns RETURN's value;
    ''' OUTPUT arguments get the parameters' final values.</summary>
    Public Function CallProcedure(name As String, args As List(Of CallArg)) As Integer
        Dim proc = FindProcedure(name)
        If proc Is Nothing Then Throw New SqlError(2812, 16, "Could not find stored procedure '" & name & "'.")
        Dim sc As New Scope With {.ProcName = proc.Name, .InProc = True}
        Dim bound As New Dictionary(Of ProcParam, CallArg)
        For i = 0 To args.Count - 1
            Dim a = args(i)
            Dim pp As ProcParam
            If a.Name IsNot Nothing Then
                pp = proc.Params.FirstOrDefault(Function(x) String.Equals(x.Name, a.Name, StringComparison.OrdinalIgnoreCase))
                If pp Is Nothing Then Throw New SqlError(8145, 16, a.Name & " is not a parameter for procedure " & proc.Name & ".")
            Else
                If i >= proc.Params.Count Then Throw New SqlError(8144, 16, "Procedure or function " & proc.Name & " has too many arguments specified.")
                ' A positional argument that follows a named one is still bound by its position
                ' here. SQL Server rejects that call (error 119) and requires every later argument
                ' to be passed as @name = value.
                pp = proc.Params(i)
            End If
            bound(pp) = a
        Next
        For Each pp In proc.Params
            Dim a As CallArg = Nothing
            Dim v As Object = Nothing
            If bound.TryGetValue(pp, a) AndAlso Not a.IsDefault Then
                v = a.Value
            ElseIf pp.DefaultToks IsNot Nothing Then
                v = Evaluate(pp.DefaultToks, New Scope)
            Else
                Throw New SqlError(201, 16, "Procedure or function '" & proc.Name & "' expects parameter '" & pp.Name & "', which was not supplied.")
            End If
            sc.Declare_(pp.Name, pp.Type, v)
        Next
        Dim noCount = Me.NoCount
        Try
            RunList(proc.Body, sc)
        Finally
            Me.NoCount = noCount
        End Try
        For Each kv In bound
            ' An argument marked OUTPUT for a parameter not declared OUTPUT is silently left
            ' unchanged in this stub, while SQL Server fails the call with error 8162.
            If kv.Key.IsOutput AndAlso kv.Value.IsOutput Then
                kv.Value.Value = sc.Vars(kv.Key.Name).Value
                kv.Value.Type = kv.Key.Type
            End If
        Next
        Return sc.ReturnValue
    End Function

    ''' <summary>SELECT (result set or @var assignment), INSERT, UPDATE, DELETE and DDL.</summary>
    Private Sub RunSql(toks As List(Of Token), scope As Scope)
        Dim first = toks(0)
        If first.IsWord("create") AndAlso toks(1).IsWord("table") Then
            ExecNonQuery(CreateTable(toks), Nothing, scope)
            Return
        End If
        If first.IsWord("truncate") Then
            ' TRUNCATE becomes a plain DELETE, so an IDENTITY column keeps counting from its last
            ' value and the deleted row count is reported as for DELETE. SQL Server's TRUNCATE
            ' TABLE resets the identity to its seed.
            toks = New List(Of Token) From {New Token With {.Kind = TK.Ident, .Text = "DELETE"}, New Token With {.Kind = TK.Ident, .Text = "FROM"}, toks(2)}
        End If
        If first.IsWord("drop") AndAlso toks(1).IsWord("proc", "procedure") Then
            DropProcedure(toks(toks.Count - 1).Text)
            Return
        End If
        If first.IsWord("delete") AndAlso Not toks(1).IsWord("from") Then toks.Insert(1, New Token With {.Kind = TK.Ident, .Text = "FROM"})
        If first.IsWord("insert") AndAlso Not toks(1).IsWord("into") Then toks.Insert(1, New Token With {.Kind = TK.Ident, .Text = "INTO"})
        If Not first.IsWord("select") Then
            Dim tr As New Translator(Me, scope)
            Dim sql = tr.Translate(toks)
            Dim curCmd = If(first.IsWord("insert"), &HC3, If(first.IsWord("update"), &HC5, If(first.IsWord("delete", "truncate"), &HC4, 0)))
            Dim n = ExecNonQuery(sql, tr, scope)
            If curCmd <> 0 Then
                scope.RowCount = n
                Output.Done(curCmd, n, scope.InProc, NoCount)
            End If
            Return
        End If
        RunSelect(toks, scope)
    End Sub

    Private Function ExecNonQuery(sql As String, tr As Translator, scope As Scope) As Integer
        Using cmd = If(tr Is Nothing, Db.CreateCommand(), MakeCommand(sql, tr, scope))
            cmd.CommandText = sql
            Return Sqlite(Function() cmd.ExecuteNonQuery())
        End Using
    End Function

    Private Shared ReadOnly ListEnd As String() = {"from", "into", "where", "group", "order", "having", "union", "except", "intersect", "option", "for"}

    Private Sub RunSelect(toks As List(Of Token), scope As Scope)
        ' the select list: after SELECT [ALL|DISTINCT] [TOP n] up to FROM/WHERE/... outside parentheses
        Dim ls = 1
        If toks.Count > ls AndAlso toks(ls).IsWord("distinct", "all") Then ls += 1
        If toks.Count > ls AndAlso toks(ls).IsWord("top") Then ls += If(toks(ls + 1).IsOp("("), CloseParen(toks, ls + 1) - ls + 1, 2)
        Dim le = ls, depth = 0
        While le < toks.Count
            If toks(le).IsOp("(") Then depth += 1
            If toks(le).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(le).Kind = TK.Ident AndAlso ListEnd.Contains(toks(le).Text.ToLowerInvariant()) Then Exit While
            le += 1
        End While
        Dim items = SplitTop(toks.GetRange(ls, le - ls))
        Dim assign = items.Count > 0 AndAlso items(0).Count > 2 AndAlso items(0)(0).Kind = TK.Var AndAlso items(0)(1).Kind = TK.Op AndAlso items(0)(1).Text.EndsWith("=")
        Dim names As New List(Of String), hints As New List(Of SqlType), targets As New List(Of Variable)
        Dim rebuilt As New List(Of Token)(toks.GetRange(0, ls))
        For Each it In items
            Dim expr = it
            Dim nm As String = ""
            If assign Then
                targets.Add(scope.Lookup(it(0).Text))
                expr = it.GetRange(2, it.Count - 2)
                If it(1).Text <> "=" Then expr.Insert(0, New Token With {.Kind = TK.Op, .Text = it(1).Text.Substring(0, 1)}) : expr.Insert(0, it(0))
            ElseIf it.Count > 2 AndAlso (it(0).IsName OrElse it(0).Kind = TK.Str) AndAlso it(1).IsOp("=") Then
                nm = it(0).Text : expr = it.GetRange(2, it.Count - 2)
            ElseIf it.Count > 1 AndAlso Not it(it.Count - 1).IsWord("end", "null") AndAlso (it(it.Count - 1).IsName OrElse it(it.Count - 1).Kind = TK.Str) AndAlso Not it(it.Count - 2).IsOp(".") AndAlso Not it(it.Count - 1).IsWord("end") AndAlso (it(it.Count - 2).Kind <> TK.Op OrElse it(it.Count - 2).IsOp(")")) Then
                nm = it(it.Count - 1).Text
                expr = it.GetRange(0, it.Count - If(it(it.Count - 2).IsWord("as"), 2, 1))
            ElseIf it.Count > 0 AndAlso it(it.Count - 1).IsName AndAlso Not it(it.Count - 1).IsWord("end", "null") AndAlso (it.Count = 1 OrElse it(it.Count - 2).IsOp(".")) Then
                nm = it(it.Count - 1).Text
            End If
            names.Add(nm)
            hints.Add(TypeHint(expr, AddressOf scope.VarType))
            If rebuilt.Count > ls Then rebuilt.Add(New Token With {.Kind = TK.Op, .Text = ","})
            rebuilt.AddRange(expr)
            If Not assign AndAlso nm <> "" Then rebuilt.Add(New Token With {.Kind = TK.QIdent, .Text = nm})
        Next
        rebuilt.AddRange(toks.GetRange(le, toks.Count - le))
        Dim tr As New Translator(Me, scope)
        Dim sql = tr.Translate(rebuilt)
        Dim rows As New List(Of Object())
        Dim cols As New List(Of Column)
        Using cmd = MakeCommand(sql, tr, scope)
            Sqlite(Function()
                       Using r = cmd.ExecuteReader()
                           Dim decl(r.FieldCount - 1) As String
                           For c = 0 To r.FieldCount - 1
                               Try
                                   decl(c) = r.GetDataTypeName(c)
                               Catch
                               End Try
                           Next
                           While r.Read()
                               Dim vals(r.FieldCount - 1) As Object
                               r.GetValues(vals)
                               rows.Add(vals)
                           End While
                           For c = 0 To r.FieldCount - 1
                               Dim same = items.Count = r.FieldCount
                               Dim col As New Column With {.Name = If(same, names(c), r.GetName(c))}
                               col.Type = If(same, hints(c), Nothing)
                               If col.Type Is Nothing AndAlso decl(c) IsNot Nothing AndAlso Not {"INTEGER", "REAL", "TEXT", "BLOB"}.Contains(decl(c)) Then col.Type = SqlType.Parse(decl(c), True)
                               col.Type = FitType(col.Type, rows, c)
                               cols.Add(col)
                           Next
                       End Using
                       Return 0
                   End Function)
        End Using
        If assign Then
            For Each row In rows
                For c = 0 To targets.Count - 1
                    targets(c).Value = targets(c).Type.Coerce(row(c))
                Next
            Next
            scope.RowCount = rows.Count
            Return
        End If
        For Each row In rows
            For c = 0 To cols.Count - 1
                row(c) = cols(c).Type.Coerce(row(c))
            Next
        Next
        scope.RowCount = rows.Count
        Output.ResultSet(cols, rows)
        Output.Done(&HC1, rows.Count, scope.InProc, NoCount)
    End Sub

    ''' <summary>The declared type, or one that holds every value of the column.</summary>
    Private Shared Function FitType(t As SqlType, rows As List(Of Object()), c As Integer) As SqlType
        Dim vals = rows.Select(Function(r) r(c)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
        If t Is Nothing Then
            If vals.Count = 0 Then Return New SqlType("int")
            If vals.Any(Function(v) TypeOf v Is Double) AndAlso vals.All(Function(v) TypeOf v Is Double OrElse TypeOf v Is Long) Then Return New SqlType("float")
            t = SqlType.OfValue(If(vals.FirstOrDefault(Function(v) TypeOf v IsNot Long), vals(0)))
            If TypeOf vals(0) Is Long AndAlso vals.Any(Function(v) TypeOf v Is Long AndAlso Math.Abs(CLng(v)) > Integer.MaxValue) Then t = New SqlType("bigint")
        End If
        If t.Name = "int" AndAlso vals.Any(Function(v) TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue)) Then t = New SqlType("bigint")
        If (t.Name = "decimal" OrElse t.Name = "numeric") AndAlso t.Scale < 0 Then
            t.Scale = Math.Min(10, vals.Select(Function(v) (Decimal.GetBits(SqlType.ToNumber(v))(3) >> 16) And &HFF).DefaultIfEmpty(0).Max())
        End If
        If t.IsChar Then
            Dim longest = vals.Select(Function(v) SqlType.ToText(v).Length).DefaultIfEmpty(0).Max()
            If t.Length >= 0 AndAlso (longest > t.Length OrElse t.Length > 4000) Then t = New SqlType(t.Name, If(longest > 4000, -1, 4000))
        End If
        Return t
    End Function

    ''' <summary>CREATE TABLE in SQLite's words: IDENTITY columns become INTEGER PRIMARY KEY AUTOINCREMENT,
    ''' text compares without case as SQL Server's default collation does, #tables are TEMP.</summary>
    Private Function CreateTable(toks As List(Of Token)) As String
        Dim i = 2
        While toks(i + 1).IsOp(".") : i += 2 : End While
        Dim name = toks(i).Text
        Dim open = i + 1
        Dim close = CloseParen(toks, open)
        Dim defs = SplitTop(toks.GetRange(open + 1, close - open - 1))
        Dim identityCol As String = Nothing
        Dim outDefs As New List(Of String)
        Dim sc As New Scope
        For Each d In defs
            If d(0).IsWord("constraint", "primary", "unique", "foreign", "check") Then Continue For
            Dim k = 1
            Dim t = ReadType(d, k)
            Dim rest = d.GetRange(k, d.Count - k)
            Dim idAt = rest.FindIndex(Function(x) x.IsWord("identity"))
            Dim sb As New StringBuilder("[" & d(0).Text & "] ")
            If idAt >= 0 Then
                identityCol = d(0).Text
                ' IDENTITY(seed, increment) arguments are discarded, and AUTOINCREMENT always
                ' starts at 1 and steps by 1. SQL Server starts at the given seed and steps by the
                ' given increment.
                If idAt + 1 < rest.Count AndAlso rest(idAt + 1).IsOp("(") Then rest.RemoveRange(idAt, CloseParen(rest, idAt + 1) - idAt + 1) Else rest.RemoveAt(idAt)
                Dim pk = rest.FindIndex(Function(x) x.IsWord("primary"))
                If pk >= 0 Then rest.RemoveRange(pk, 2)
                sb.Append("INTEGER PRIMARY KEY AUTOINCREMENT ")
            Else
                sb.Append(t.ToString()).Append(" "c)
            End If
            rest.RemoveAll(Function(x) x.IsWord("clustered", "nonclustered"))
            Dim col = rest.FindIndex(Function(x) x.IsWord("collate"))
            ' An explicit COLLATE clause is removed and every char column gets NOCASE, so a
            ' case-sensitive collation still compares without case here. SQLite's NOCASE folds
            ' only ASCII letters, while SQL Server's case-insensitive collations fold other
            ' letters too.
            If col >= 0 Then rest.RemoveRange(col, 2)
            sb.Append(New Translator(Me, sc).Translate(rest))
            If t.IsChar Then sb.Append(" COLLATE NOCASE")
            outDefs.Add(sb.ToString())
        Next
        For Each d In defs
            If Not d(0).IsWord("constraint", "primary", "unique", "foreign", "check") Then Continue For
            Dim c = d
            If c(0).IsWord("constraint") Then c = c.GetRange(2, c.Count - 2)
            c = c.Where(Function(x) Not x.IsWord("clustered", "nonclustered", "asc", "desc")).ToList()
            If c(0).IsWord("primary") AndAlso identityCol IsNot Nothing AndAlso c.Count = 5 AndAlso String.Equals(c(3).Text, identityCol, StringComparison.OrdinalIgnoreCase) Then Continue For
            outDefs.Add(New Translator(Me, sc).Translate(c))
        Next
        ' A #table becomes a SQLite TEMP table that lasts for the whole connection. SQL Server
        ' drops a #table created inside a procedure when that procedure ends.
        Return "CREATE " & If(name.StartsWith("#"), "TEMP ", "") & "TABLE [" & name & "] (" & String.Join(", ", outDefs) & ")"
    End Function
End Class

''' <summary>Ends the batch (or the procedure call of an RPC) after an error that SQL Server treats so.</summary>
Friend Class AbortBatch
    Inherits Exception
End Class

Friend Class CallArg
    Public Name As String
    Public Value As Object
    Public Type As SqlType
    Public IsOutput As Boolean
    Public IsDefault As Boolean
    Public OutVar As Variable
    Public Ordinal As Integer
End Class

Friend Class Column
    Public Name As String
    Public Type As SqlType
End Class
