' Stands in for Microsoft SQL Server: T-SQL tokens, types and values, and the translation of
' T-SQL statements into the SQLite dialect (with the catalog views SQL Server has and SQLite lacks).

Friend Enum TK
    Ident
    QIdent
    Str
    Num
    Hex
    Var
    GVar
    Op
End Enum

Friend Class Token
    Public Kind As TK
    Public Text As String
    Public Line As Integer
    Public Pos As Integer

    Public Function IsWord(ParamArray words() As String) As Boolean
        If Kind <> TK.Ident Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function

    ''' <summary>Name of an identifier, quoted or not.</summary>
    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TK.Ident OrElse Kind = TK.QIdent
        End Get
    End Property
End Class

''' <summary>Error raised to the client as an ERROR token.</summary>
Friend Class SqlError
    Inherits Exception
    Public Number As Integer
    Public Severity As Integer
    Public State As Integer = 1
    Public AbortsBatch As Boolean
    Public Sub New(number As Integer, severity As Integer, message As String, Optional abortsBatch As Boolean = False)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
        Me.AbortsBatch = abortsBatch
    End Sub
End Class

''' <summary>A T-SQL data type: base name in lower case, length (-1 = max), precision, scale.</summary>
Friend Class SqlType
    Public Name As String
    Public Length As Integer
    Public Precision As Integer
    Public Scale As Integer

    Public Sub New(name As String, Optional length As Integer = 0, Optional precision As Integer = 0, Optional scale As Integer = 0)
        Me.Name = name.ToLowerInvariant()
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
    End Sub

    Public ReadOnly Property IsChar As Boolean
        Get
            Return Name Like "*char" OrElse Name = "text" OrElse Name = "ntext" OrElse Name = "xml" OrElse Name = "sysname"
        End Get
    End Property

    Public ReadOnly Property IsBinary As Boolean
        Get
            Return Name = "varbinary" OrElse Name = "binary" OrElse Name = "image" OrElse Name = "blob"
        End Get
    End Property

    Public ReadOnly Property IsDate As Boolean
        Get
            Return Name Like "*datetime*" OrElse Name = "date"
        End Get
    End Property

    Public Overrides Function ToString() As String
        If IsChar OrElse IsBinary Then Return Name & "(" & CStr(Length) & ")"
        If Name = "decimal" OrElse Name = "numeric" Then Return Name & "(" & Precision & "," & Scale & ")"
        Return Name
    End Function

    ''' <summary>Type of a declared column or variable (also SQLite's declared types).</summary>
    Public Shared Function Parse(text As String, Optional fromDecl As Boolean = False) As SqlType
        If text Is Nothing Then Return Nothing
        Dim t = text.Trim().ToLowerInvariant().Replace("[", "").Replace("]", "")
        Dim args As String() = {}
        Dim p = t.IndexOf("("c)
        If p >= 0 Then
            args = t.Substring(p + 1).TrimEnd(")"c, " "c).Split(","c).Select(Function(a) a.Trim()).ToArray()
            t = t.Substring(0, p).Trim()
        End If
        Dim a0 = If(args.Length > 0, If(args(0) = "max", -1, CInt(Val(args(0)))), 0)
        Dim a1 = If(args.Length > 1, CInt(Val(args(1))), 0)
        Select Case t
            Case "int", "integer" : Return New SqlType("int", precision:=10)
            Case "tinyint" : Return New SqlType("tinyint", precision:=3)
            Case "smallint" : Return New SqlType("smallint", precision:=5)
            Case "bigint" : Return New SqlType("bigint", precision:=19)
            Case "bit", "datetime", "date", "float", "uniqueidentifier" : Return New SqlType(t)
            ' datetime2 and smalldatetime both become plain datetime here, while SQL Server keeps
            ' them as separate types with their own precision and range.
            Case "datetime2", "smalldatetime" : Return New SqlType("datetime")
            ' real becomes the 8-byte float here, whereas SQL Server's real is a 4-byte float(24).
            Case "real", "double" : Return New SqlType("float")
            ' A char or binary type written with no length gets length 1 here, even inside CAST
            ' and CONVERT, where SQL Server uses 30.
            Case "nvarchar", "varchar", "nchar", "char" : Return New SqlType(t, If(args.Length = 0, If(fromDecl, -1, 1), a0))
            ' text and ntext both become nvarchar(max) here, while SQL Server keeps each as a
            ' legacy type of its own, and text is not Unicode.
            Case "text", "ntext", "xml", "clob" : Return New SqlType(If(t = "xml", "xml", "nvarchar"), -1)
            Case "sysname" : Return New SqlType("nvarchar", 128)
            Case "varbinary", "binary" : Return New SqlType(t, If(args.Length = 0, If(fromDecl, -1, 1), a0))
            Case "image", "blob" : Return New SqlType("varbinary", -1)
            Case "decimal", "numeric" : Return New SqlType(t, 0, If(args.Length = 0, 18, a0), If(args.Length = 0 AndAlso fromDecl, -1, a1))
            ' money becomes decimal(19,4) here, while SQL Server treats money as a type of its
            ' own.
            Case "money" : Return New SqlType("decimal", 0, 19, 4)
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>xtype code of sysobjects/syscolumns.</summary>
    Public ReadOnly Property XType As Integer
        Get
            Select Case Name
                Case "int" : Return 56
                Case "tinyint" : Return 48
                Case "smallint" : Return 52
                Case "bigint" : Return 127
                Case "bit" : Return 104
                Case "datetime" : Return 61
                Case "date" : Return 40
                Case "float" : Return 62
                Case "uniqueidentifier" : Return 36
                Case "nvarchar" : Return 231
                Case "varchar" : Return 167
                Case "nchar" : Return 239
                Case "char" : Return 175
                Case "xml" : Return 241
                Case "varbinary" : Return 165
                Case "binary" : Return 173
                Case "decimal" : Return 106
                Case "numeric" : Return 108
                Case Else : Return 0
            End Select
        End Get
    End Property

    ''' <summary>Converts a SQLite or .NET value to the .NET value of this type (Nothing = NULL).</summary>
    Public Function Coerce(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Try
            Select Case Name
                ' CInt, CByte and CShort round a fraction to the nearest even number, so 3.5 gives
                ' 4. SQL Server truncates when converting decimal to an integer type, so 3.5 gives
                ' 3. An out-of-range value ends as error 245 here, where SQL Server raises an
                ' arithmetic overflow error.
                Case "int" : Return CInt(ToNumber(v))
                Case "tinyint" : Return CByte(ToNumber(v))
                Case "smallint" : Return CShort(ToNumber(v))
                Case "bigint" : Return CLng(ToNumber(v))
                Case "bit"
                    ' Any non-numeric string other than 'true' gives False here, while SQL Server
                    ' raises a conversion error for text other than 'TRUE' or 'FALSE'.
                    If TypeOf v Is String AndAlso Not IsNumeric(v) Then Return String.Equals(CStr(v), "true", StringComparison.OrdinalIgnoreCase)
                    Return ToNumber(v) <> 0
                Case "float" : Return CDbl(ToNumber(v))
                Case "decimal", "numeric" : Return ToNumber(v)
                Case "datetime" : Return ToDate(v)
                Case "date" : Return ToDate(v).Date
                Case "uniqueidentifier"
                    If TypeOf v Is Guid Then Return v
                    If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
                    Return New Guid(CStr(v))
                Case "varbinary", "binary"
                    If TypeOf v Is Byte() Then Return v
                    ' Any non-binary value becomes the UTF-16 bytes of its text here, so CAST(1 AS
                    ' varbinary) gives the bytes of "1", while SQL Server gives the integer's own
                    ' four bytes.
                    Return Encoding.Unicode.GetBytes(ToText(v))
                Case Else
                    Dim s = ToText(v)
                    If Length > 0 AndAlso s.Length > Length Then s = s.Substring(0, Length)
                    Return s
            End Select
        Catch ex As SqlError
            Throw
        Catch ex As Exception
            Throw New SqlError(245, 16, "Conversion failed when converting the value '" & ToText(v) & "' to data type " & Name & ".")
        End Try
    End Function

    Public Shared Function ToNumber(v As Object) As Decimal
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        If TypeOf v Is String Then Return Decimal.Parse(CStr(v).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
        If TypeOf v Is Double Then Return CDec(CDbl(v))
        Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared ReadOnly DateFormats As String() = {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss"}

    Public Shared Function ToDate(v As Object) As Date
        If TypeOf v Is Date Then Return CDate(v)
        Dim s = CStr(v).Trim()
        Dim d As Date
        If Date.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        ' Only the formats in DateFormats are accepted here, whereas SQL Server also reads month
        ' names, slashed forms and other language-dependent dates.
        Throw New SqlError(241, 16, "Conversion failed when converting date and/or time from character string.")
    End Function

    ''' <summary>Text of a value as T-SQL converts it to nvarchar.</summary>
    Public Shared Function ToText(v As Object) As String
        ' Dates become yyyy-MM-dd HH:mm:ss.fff text here, while SQL Server's default
        ' datetime-to-nvarchar conversion gives a month name, day, year and an AM/PM time.
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return Encoding.Unicode.GetString(CType(v, Byte()))
        If TypeOf v Is Guid Then Return CType(v, Guid).ToString().ToUpperInvariant()
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The value as SQLite stores it: dates as sortable text, bits as 0/1, decimals as REAL.</summary>
    Public Shared Function ToSqlite(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is Date Then Return ToText(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Guid Then Return ToText(v)
        If TypeOf v Is Decimal Then
            Dim d = CDec(v)
            If d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 9.2E+18D Then Return CLng(d)
            Return CDbl(d)
        End If
        If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer Then Return CLng(v)
        Return v
    End Function

    ''' <summary>The type SQL Server would give a value that comes with no declared type.</summary>
    Public Shared Function OfValue(v As Object) As SqlType
        If TypeOf v Is Long Then
            Dim l = CLng(v)
            Return If(l >= Integer.MinValue AndAlso l <= Integer.MaxValue, New SqlType("int"), New SqlType("bigint"))
        End If
        If TypeOf v Is Integer Then Return New SqlType("int")
        If TypeOf v Is Short Then Return New SqlType("smallint")
        If TypeOf v Is Byte Then Return New SqlType("tinyint")
        If TypeOf v Is Boolean Then Return New SqlType("bit")
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return New SqlType("float")
        If TypeOf v Is Decimal Then Return New SqlType("decimal", 0, 38, 10)
        If TypeOf v Is Date Then Return New SqlType("datetime")
        If TypeOf v Is Guid Then Return New SqlType("uniqueidentifier")
        If TypeOf v Is Byte() Then Return New SqlType("varbinary", -1)
        Return New SqlType("nvarchar", 4000)
    End Function
End Class

Friend Module TSql

    Public Function Tokenize(sql As String) As List(Of Token)
        Dim res As New List(Of Token)
        Dim i = 0, line = 1
        Dim n = sql.Length
        While i < n
            Dim c = sql(i)
            If c = vbLf Then line += 1 : i += 1 : Continue While
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth = 0
                Do
                    If sql(i) = vbLf Then line += 1
                    If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then depth += 1 : i += 2 : Continue Do
                    If sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then depth -= 1 : i += 2 : If depth = 0 Then Exit Do Else Continue Do
                    i += 1
                Loop While i < n
                Continue While
            End If
            Dim t As New Token With {.Line = line, .Pos = i}
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                        Exit While
                    End If
                    If sql(i) = vbLf Then line += 1
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                t.Kind = TK.Str : t.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then sb.Append(close) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                t.Kind = TK.QIdent : t.Text = sb.ToString()
            ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                Dim s = i + 2
                i = s
                While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                t.Kind = TK.Hex : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) Then
                    i += 1
                    If i < n AndAlso (sql(i) = "+"c OrElse sql(i) = "-"c) Then i += 1
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                t.Kind = TK.Num : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c) : i += 1 : End While
                t.Text = sql.Substring(s, i - s)
                t.Kind = If(t.Text.StartsWith("@@"), TK.GVar, If(c = "@"c, TK.Var, TK.Ident))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If {"<>", "!=", "<=", ">=", "+=", "-=", "*=", "/=", "||", "!<", "!>"}.Contains(two) Then
                    t.Text = two : i += 2
                Else
                    t.Text = c : i += 1
                End If
                t.Kind = TK.Op
            End If
            res.Add(t)
        End While
        Return res
    End Function

    ''' <summary>Index of the parenthesis that closes the one at open.</summary>
    Public Function CloseParen(toks As List(Of Token), open As Integer) As Integer
        Dim depth = 0
        For k = open To toks.Count - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return k
            End If
        Next
        Throw New SqlError(102, 15, "Incorrect syntax near '('.")
    End Function

    ''' <summary>Splits tokens at the commas outside parentheses.</summary>
    Public Function SplitTop(toks As List(Of Token)) As List(Of List(Of Token))
        Dim res As New List(Of List(Of Token))
        Dim cur As New List(Of Token)
        Dim depth = 0
        For Each t In toks
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(",") Then
                res.Add(cur) : cur = New List(Of Token)
            Else
                cur.Add(t)
            End If
        Next
        If cur.Count > 0 OrElse res.Count > 0 Then res.Add(cur)
        Return res
    End Function

    ''' <summary>Reads a type (name and optional arguments) starting at toks(i); i moves past it.</summary>
    Public Function ReadType(toks As List(Of Token), ByRef i As Integer) As SqlType
        Dim sb As New StringBuilder(toks(i).Text)
        i += 1
        If toks(i - 1).IsWord("double") AndAlso i < toks.Count AndAlso toks(i).IsWord("precision") Then i += 1
        If i < toks.Count AndAlso toks(i).IsOp("(") Then
            Dim e = CloseParen(toks, i)
            sb.Append("(")
            For k = i + 1 To e - 1 : sb.Append(toks(k).Text) : Next
            sb.Append(")")
            i = e + 1
        End If
        Dim t = SqlType.Parse(sb.ToString())
        If t Is Nothing Then Throw New SqlError(2715, 16, "Column, parameter, or variable: Cannot find data type " & sb.ToString() & ".")
        Return t
    End Function

    Private ReadOnly StringFunctions As String() = {"ltrim", "rtrim", "substring", "left", "right", "replace", "upper", "lower", "str", "char", "nchar", "space", "replicate", "reverse", "stuff", "concat", "format", "newid"}
    Public ReadOnly TableHints As String() = {"nolock", "tablockx", "tablock", "rowlock", "updlock", "holdlock", "readpast", "xlock", "paglock", "readcommitted", "serializable", "readuncommitted"}

    ''' <summary>Declared type of a select-list item, where T-SQL decides it by its form.</summary>
    Public Function TypeHint(item As List(Of Token), vars As Func(Of String, SqlType)) As SqlType
        If item.Count = 0 Then Return Nothing
        Dim f = item(0)
        If item.Count = 1 Then
            Select Case f.Kind
                Case TK.Var : Return vars(f.Text)
                Case TK.Str : Return New SqlType("nvarchar", Math.Max(1, f.Text.Length))
                ' A literal with a decimal point always gets precision 18 here, so 1.25 is
                ' decimal(18,2), while SQL Server counts its digits and makes it numeric(3,2).
                Case TK.Num : Return If(f.Text.Contains("."), New SqlType("decimal", 0, 18, f.Text.Length - f.Text.IndexOf("."c) - 1), New SqlType("int"))
                Case TK.GVar
                    If f.Text.Equals("@@spid", StringComparison.OrdinalIgnoreCase) Then Return New SqlType("smallint")
                    If f.Text.Equals("@@identity", StringComparison.OrdinalIgnoreCase) Then Return New SqlType("numeric", 0, 38, 0)
                    Return New SqlType("int")
            End Select
            Return Nothing
        End If
        If f.Kind <> TK.Ident OrElse Not item(1).IsOp("(") Then Return Nothing
        Dim e = CloseParen(item, 1)
        If e <> item.Count - 1 Then Return Nothing
        Dim inner = item.GetRange(2, e - 2)
        Select Case f.Text.ToLowerInvariant()
            Case "cast"
                For k = inner.Count - 1 To 0 Step -1
                    If inner(k).IsWord("as") Then Dim p = k + 1 : Return ReadType(inner, p)
                Next
            Case "convert"
                Dim p = 0 : Return ReadType(inner, p)
            Case "scope_identity" : Return New SqlType("numeric", 0, 38, 0)
            Case "count" : Return New SqlType("int")
            Case "count_big" : Return New SqlType("bigint")
            Case "getdate", "getutcdate", "dateadd" : Return New SqlType("datetime")
            Case "len", "datalength", "charindex", "datediff", "datepart", "year", "month", "day", "object_id" : Return New SqlType("int")
            Case "isnull", "coalesce", "max", "min", "sum"
                Dim parts = SplitTop(inner)
                If parts.Count > 0 Then
                    Dim h = TypeHint(parts(0), vars)
                    If h Is Nothing AndAlso parts.Count > 1 AndAlso Not f.IsWord("max", "min", "sum") Then h = TypeHint(parts(1), vars)
                    If h IsNot Nothing AndAlso f.IsWord("max", "min", "sum") AndAlso parts(0).Count > 1 AndAlso Not parts(0)(0).IsWord("cast", "convert") Then Return Nothing
                    Return h
                End If
        End Select
        If StringFunctions.Contains(f.Text.ToLowerInvariant()) Then Return New SqlType("nvarchar", 4000)
        Return Nothing
    End Function
End Module

''' <summary>Translates T-SQL tokens into SQLite text. Variables become @name parameters.</summary>
Friend Class Translator
    Public Session As SqlSession
    Public Scope As Scope
    Public UsedVars As New HashSet(Of String)
    Private ReadOnly sb As New StringBuilder

    Public Sub New(session As SqlSession, scope As Scope)
        Me.Session = session
        Me.Scope = scope
    End Sub

    Public Function Translate(toks As List(Of Token)) As String
        sb.Clear()
        Dim limit As String = Nothing
        Emit(toks, 0, toks.Count, limit)
        If limit IsNot Nothing Then sb.Append(" LIMIT ").Append(limit)
        Return sb.ToString()
    End Function

    Private Sub Out(s As String)
        If sb.Length > 0 Then sb.Append(" "c)
        sb.Append(s)
    End Sub

    Private Function Quote(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    Private Function IsStringish(toks As List(Of Token), k As Integer, leftSide As Boolean) As Boolean
        If k < 0 OrElse k >= toks.Count Then Return False
        Dim t = toks(k)
        If t.Kind = TK.Str Then Return True
        If t.Kind = TK.Var Then
            Dim ty = Scope.VarType(t.Text)
            Return ty IsNot Nothing AndAlso ty.IsChar
        End If
        Dim fn As Integer = -1
        If leftSide AndAlso t.IsOp(")") Then
            Dim depth = 0
            For j = k To 0 Step -1
                If toks(j).IsOp(")") Then depth += 1
                If toks(j).IsOp("(") Then depth -= 1 : If depth = 0 Then fn = j - 1 : Exit For
            Next
        ElseIf Not leftSide AndAlso t.Kind = TK.Ident AndAlso k + 1 < toks.Count AndAlso toks(k + 1).IsOp("(") Then
            fn = k
        End If
        If fn < 0 OrElse toks(fn).Kind <> TK.Ident Then Return False
        Dim e = CloseParen(toks, fn + 1)
        Dim h = TypeHint(toks.GetRange(fn, e - fn + 1), AddressOf Scope.VarType)
        Return h IsNot Nothing AndAlso h.IsChar
    End Function

    Private Sub Emit(toks As List(Of Token), from As Integer, [to] As Integer, ByRef limit As String)
        Dim k = from
        Dim concat As New Dictionary(Of Integer, Boolean)
        Dim depth = 0
        While k < [to]
            Dim t = toks(k)
            Dim nx As Token = If(k + 1 < [to], toks(k + 1), Nothing)
            Select Case t.Kind
                Case TK.Str : Out("'" & t.Text.Replace("'", "''") & "'")
                Case TK.Hex : Out("X'" & If(t.Text.Length Mod 2 = 1, "0", "") & t.Text & "'")
                Case TK.Num : Out(t.Text)
                Case TK.Var
                    Scope.Lookup(t.Text)
                    UsedVars.Add(t.Text.ToLowerInvariant())
                    Out(t.Text.ToLowerInvariant())
                Case TK.GVar
                    Select Case t.Text.ToLowerInvariant()
                        Case "@@spid" : Out(CStr(Session.Spid))
                        Case "@@rowcount" : Out(CStr(Scope.RowCount))
                        Case "@@trancount" : Out(CStr(Session.TranCount))
                        Case "@@error" : Out(CStr(Scope.LastError))
                        Case "@@identity" : Out("last_insert_rowid()")
                        ' @@version is a fixed string here, unlike SQL Server, which reports its
                        ' build, edition and operating system.
                        Case "@@version" : Out("'Microsoft SQL Server stand-in'")
                        Case Else : Throw New SqlError(137, 15, "Must declare the scalar variable """ & t.Text & """.")
                    End Select
                Case TK.QIdent, TK.Ident
                    Dim w = t.Text.ToLowerInvariant()
                    Dim call_ = t.Kind = TK.Ident AndAlso nx IsNot Nothing AndAlso nx.IsOp("(")
                    ' [db]..sysobjects / syscolumns, dbo.x, INFORMATION_SCHEMA.x, sys.databases
                    If nx IsNot Nothing AndAlso nx.IsOp(".") AndAlso k + 2 < [to] Then
                        Dim n2 = toks(k + 2)
                        If n2.IsOp(".") AndAlso k + 3 < [to] AndAlso toks(k + 3).IsName Then
                            Out(Quote(Session.CatalogTable(toks(k + 3).Text, t.Text)))
                            k += 4 : Continue While
                        End If
                        If w = "information_schema" OrElse w = "sys" Then
                            Out(Quote(Session.CatalogTable(n2.Text, w)))
                            k += 3 : Continue While
                        End If
                        If w = "dbo" Then k += 2 : Continue While
                    End If
                    If w = "sysobjects" OrElse w = "syscolumns" Then
                        Out(Quote(Session.CatalogTable(w, Nothing))) : k += 1 : Continue While
                    End If
                    If t.Text.StartsWith("#") Then Out(Quote(t.Text)) : k += 1 : Continue While
                    If t.Kind = TK.QIdent Then Out(Quote(t.Text)) : k += 1 : Continue While
                    If w = "top" Then
                        If nx.IsOp("(") Then
                            Dim e = CloseParen(toks, k + 1)
                            limit = New Translator(Session, Scope).Translate(toks.GetRange(k + 2, e - k - 2))
                            UsedVars.UnionWith(toks.GetRange(k + 2, e - k - 2).Where(Function(x) x.Kind = TK.Var).Select(Function(x) x.Text.ToLowerInvariant()))
                            k = e + 1
                        Else
                            limit = nx.Text : k += 2
                        End If
                        Continue While
                    End If
                    ' Table hints in WITH (...) are dropped here, so SQL Server's locking and
                    ' isolation effects never happen. CLUSTERED and NONCLUSTERED are skipped the
                    ' same way.
                    If w = "with" AndAlso nx IsNot Nothing AndAlso nx.IsOp("(") AndAlso k + 2 < [to] AndAlso TableHints.Contains(toks(k + 2).Text.ToLowerInvariant()) Then
                        k = CloseParen(toks, k + 1) + 1 : Continue While
                    End If
                    If (w = "clustered" OrElse w = "nonclustered") Then k += 1 : Continue While
                    If call_ Then
                        Dim e = CloseParen(toks, k + 1)
                        Select Case w
                            Case "cast", "convert"
                                Dim inner = toks.GetRange(k + 2, e - k - 2)
                                Dim ty As SqlType, expr As List(Of Token)
                                If w = "cast" Then
                                    Dim asAt = inner.FindLastIndex(Function(x) x.IsWord("as"))
                                    Dim p = asAt + 1
                                    ty = ReadType(inner, p)
                                    expr = inner.GetRange(0, asAt)
                                Else
                                    Dim p = 0
                                    ty = ReadType(inner, p)
                                    expr = SplitTop(inner.GetRange(p + 1, inner.Count - p - 1))(0)
                                End If
                                Dim dummy As String = Nothing
                                Dim fn As String
                                If ty.IsDate Then
                                    fn = If(ty.Name = "date", "tsql_date(", "tsql_datetime(")
                                    Out(fn) : Emit(expr, 0, expr.Count, dummy) : sb.Append(")")
                                Else
                                    ' CAST maps only to a SQLite storage class, so length,
                                    ' precision and scale are ignored. CAST('abcdef' AS
                                    ' varchar(3)) stays 'abcdef' and CAST(1.2345 AS decimal(5,2))
                                    ' stays 1.2345, where SQL Server gives 'abc' and 1.23.
                                    Dim target = If(ty.IsChar OrElse ty.Name = "uniqueidentifier", "TEXT", If(ty.IsBinary, "BLOB", If(ty.Name = "float", "REAL", If(ty.Name = "decimal" OrElse ty.Name = "numeric", "NUMERIC", "INTEGER"))))
                                    Out("CAST(") : Emit(expr, 0, expr.Count, dummy) : Out("AS " & target & ")")
                                End If
                                k = e + 1 : Continue While
                            ' SCOPE_IDENTITY() and @@IDENTITY both become SQLite's
                            ' last_insert_rowid() here, which gives 0 when nothing was inserted.
                            ' SQL Server gives NULL when no identity value was made, and only
                            ' SCOPE_IDENTITY keeps to the current scope.
                            Case "scope_identity" : Out("last_insert_rowid()") : k = e + 1 : Continue While
                            Case "getdate", "getutcdate", "sysdatetime"
                                Out("strftime('%Y-%m-%d %H:%M:%f','now'" & If(w = "getutcdate", "", ",'localtime'") & ")")
                                k = e + 1 : Continue While
                            Case "object_id"
                                Dim args = SplitTop(toks.GetRange(k + 2, e - k - 2))
                                Dim id = If(args(0).Count = 1 AndAlso args(0)(0).Kind = TK.Str, Session.ObjectId(args(0)(0).Text), Nothing)
                                Out(If(id.HasValue, CStr(id.Value), "NULL"))
                                k = e + 1 : Continue While
                            Case "dateadd", "datediff", "datepart"
                                Out(w & "('" & toks(k + 2).Text.ToLowerInvariant() & "'")
                                k += 3 : Continue While
                            Case "isnull" : Out("ifnull") : k += 1 : Continue While
                            Case "len", "datalength" : Out("tsql_" & w) : k += 1 : Continue While
                            ' SQLite's substr counts a negative start from the end, so
                            ' SUBSTRING('abc', -1, 3) gives the last character here. SQL Server
                            ' treats positions before 1 as lying ahead of the string and gives
                            ' 'a'.
                            Case "substring" : Out("substr") : k += 1 : Continue While
                            Case "left", "right", "charindex" : Out("tsql_" & w) : k += 1 : Continue While
                        End Select
                    End If
                    Out(t.Text)
                Case TK.Op
                    If t.Text = "(" Then depth += 1
                    If t.Text = ")" Then concat.Remove(depth) : depth -= 1
                    If t.Text = "," Then concat.Remove(depth)
                    If t.Text = "+" Then
                        Dim isConcat = concat.ContainsKey(depth) OrElse IsStringish(toks, k - 1, True) OrElse IsStringish(toks, k + 1, False)
                        If isConcat Then concat(depth) = True : Out("||") : k += 1 : Continue While
                    End If
                    Out(t.Text)
            End Select
            k += 1
        End While
    End Sub
End Class
