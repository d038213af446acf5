' Stands in for Microsoft SQL Server: the TDS 7.4 protocol as the managed System.Data.SqlClient
' speaks it - PRELOGIN (no encryption), LOGIN7, SQL batches, RPC (by name and sp_executesql),
' transaction-manager requests, ATTENTION and reset-connection - and the tokens of the answers.

''' <summary>Builds the token stream of one answer and sends it in packets of type 4.</summary>
Friend Class ResultWriter
    Private ReadOnly ms As New MemoryStream
    Private ReadOnly w As New BinaryWriter(ms, Encoding.Unicode)
    Public HadError As Boolean
    Public Log As TextWriter
    Public Const Collation As Long = &H3400D00409L ' SQL_Latin1_General_CP1_CI_AS

    Public Sub U8(b As Integer)
        w.Write(CByte(b And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        w.Write(CUShort(v And &HFFFF))
    End Sub
    Public Sub I32(v As Integer)
        w.Write(v)
    End Sub
    Public Sub BVarchar(s As String)
        U8(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarchar(s As String)
        U16(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub Bytes(b As Byte())
        w.Write(b)
    End Sub
    Private Sub WriteCollation()
        For i = 0 To 4 : U8(CInt((Collation >> (8 * i)) And &HFF)) : Next
    End Sub

    ''' <summary>A token with a 2-byte length: the body is written by the action.</summary>
    Public Sub Sized(token As Integer, body As Action)
        U8(token)
        Dim at = ms.Position
        U16(0)
        body()
        Dim [end] = ms.Position
        ms.Position = at
        U16(CInt([end] - at - 2))
        ms.Position = [end]
    End Sub

    Public Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        Sized(&HE3, Sub()
                        U8(type)
                        U8(newValue.Length) : Bytes(newValue)
                        U8(oldValue.Length) : Bytes(oldValue)
                    End Sub)
    End Sub

    Public Sub EnvChangeText(type As Integer, newValue As String, oldValue As String)
        Sized(&HE3, Sub()
                        U8(type)
                        BVarchar(newValue)
                        BVarchar(oldValue)
                    End Sub)
    End Sub

    ''' <summary>INFO (severity 10 or less, PRINT as number 0) or ERROR token.</summary>
    Public Sub Message(number As Integer, severity As Integer, state As Integer, text As String, proc As String, line As Integer)
        If severity > 10 Then HadError = True
        If Log IsNot Nothing Then Log.WriteLine(If(severity > 10, "Msg " & number & ", Level " & severity & ", Procedure " & proc & ", Line " & line & ": ", "") & text)
        Sized(If(severity > 10, &HAA, &HAB), Sub()
                                                 I32(number) : U8(state) : U8(severity)
                                                 ' The server name in every message is the fixed text
                                                 ' shown here, whereas SQL Server sends its own
                                                 ' instance name.
                                                 UsVarchar(If(text, "")) : BVarchar("SQLSTANDIN") : BVarchar(If(proc, "")) : I32(line)
                                             End Sub)
    End Sub

    Public Sub DoneToken(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : w.Write(count)
    End Sub

    ''' <summary>DONE (MORE) in a batch, DONEINPROC in a procedure, with the row count unless NOCOUNT.</summary>
    Public Sub Done(curCmd As Integer, count As Integer, inProc As Boolean, noCount As Boolean)
        DoneToken(If(inProc, &HFF, &HFD), &H1 Or If(noCount, 0, &H10), curCmd, If(noCount, 0, count))
    End Sub

    Public Sub TypeInfo(t As SqlType)
        Select Case t.Name
            Case "int" : U8(&H26) : U8(4)
            Case "tinyint" : U8(&H26) : U8(1)
            Case "smallint" : U8(&H26) : U8(2)
            Case "bigint" : U8(&H26) : U8(8)
            Case "bit" : U8(&H68) : U8(1)
            Case "float" : U8(&H6D) : U8(8)
            Case "datetime" : U8(&H6F) : U8(8)
            Case "date" : U8(&H28)
            Case "uniqueidentifier" : U8(&H24) : U8(16)
            ' Decimal and numeric columns always report precision 38 with the declared scale,
            ' whereas SQL Server reports each column's own precision.
            Case "decimal", "numeric" : U8(&H6A) : U8(17) : U8(38) : U8(t.Scale)
            Case "varbinary", "binary" : U8(&HA5) : U16(If(t.Length < 0 OrElse t.Length > 8000, &HFFFF, t.Length))
            ' Every other type name, varchar and char included, is described as nvarchar with the
            ' fixed collation, whereas SQL Server sends varchar as a single-byte character type
            ' with the column's own collation.
            Case Else : U8(&HE7) : U16(If(t.Length < 0 OrElse t.Length > 4000, &HFFFF, t.Length * 2)) : WriteCollation()
        End Select
    End Sub

    Private Sub Plp(b As Byte())
        If b Is Nothing Then w.Write(&HFFFFFFFFFFFFFFFFUL) : Return
        w.Write(CULng(b.Length))
        If b.Length > 0 Then I32(b.Length) : Bytes(b)
        I32(0)
    End Sub

    Public Sub Value(t As SqlType, v As Object)
        Dim isMax = (t.IsChar AndAlso (t.Length < 0 OrElse t.Length > 4000)) OrElse (t.IsBinary AndAlso (t.Length < 0 OrElse t.Length > 8000))
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If isMax Then Plp(Nothing) Else If t.IsChar OrElse t.IsBinary Then U16(&HFFFF) Else U8(0)
            Return
        End If
        Select Case t.Name
            Case "int" : U8(4) : I32(CInt(v))
            Case "tinyint" : U8(1) : U8(CByte(v))
            Case "smallint" : U8(2) : w.Write(CShort(v))
            Case "bigint" : U8(8) : w.Write(CLng(v))
            Case "bit" : U8(1) : U8(If(CBool(v), 1, 0))
            Case "float" : U8(8) : w.Write(CDbl(v))
            Case "datetime"
                Dim d = CDate(v)
                U8(8) : I32(CInt((d.Date - New Date(1900, 1, 1)).TotalDays)) : w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case "date"
                Dim days = CInt((CDate(v).Date - New Date(1, 1, 1)).TotalDays)
                U8(3) : U8(days) : U8(days >> 8) : U8(days >> 16)
            Case "uniqueidentifier" : U8(16) : Bytes(CType(v, Guid).ToByteArray())
            Case "decimal", "numeric"
                Dim d = Math.Round(CDec(v), t.Scale)
                Dim scaled = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, t.Scale)))
                Dim bits = Decimal.GetBits(scaled)
                U8(17) : U8(If(d < 0, 0, 1)) : I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
            Case Else
                Dim b = If(t.IsBinary, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                If isMax Then Plp(b) Else U16(b.Length) : Bytes(b)
        End Select
    End Sub

    Public Sub ResultSet(cols As List(Of Column), rows As List(Of Object()))
        U8(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0) : U16(&H1 Or &H8) : TypeInfo(c.Type) : BVarchar(If(c.Name, ""))
        Next
        For Each r In rows
            U8(&HD1)
            For i = 0 To cols.Count - 1
                Value(cols(i).Type, r(i))
            Next
        Next
    End Sub

    Public Sub ReturnStatus(v As Integer)
        U8(&H79) : I32(v)
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, t As SqlType, v As Object)
        U8(&HAC) : U16(ordinal) : BVarchar(name) : U8(1) : I32(0) : U16(&H1) : TypeInfo(t) : Value(t, v)
    End Sub

    Public Sub Clear()
        ms.SetLength(0)
        HadError = False
    End Sub

    Public Sub Send(s As Stream, packetSize As Integer)
        Dim data = ms.ToArray()
        If data.Length = 0 Then Return
        ms.SetLength(0)
        HadError = False
        Dim pos = 0
        Dim id = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim hdr As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id And &HFF), 0}
            s.Write(hdr, 0, 8)
            s.Write(data, pos, n)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

''' <summary>One client connection: reads requests and answers them.</summary>
Friend Class TdsConnection
    Public Shared User As String
    Public Shared Password As String

    Private ReadOnly client As TcpClient
    Private ReadOnly s As Stream
    Private ReadOnly out As New ResultWriter
    Private ReadOnly session As New SqlSession
    Private packetSize As Integer = 4096
    Private loginDb As String
    Private tranId As Long

    Public Sub New(client As TcpClient)
        Me.client = client
        s = client.GetStream()
        session.Output = out
    End Sub

    Private Function ReadExactly(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = s.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    ''' <summary>Reads one message (all packets up to end-of-message): type, status of the first packet, data.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim data As New MemoryStream
        Dim first = True
        Do
            Dim hdr = ReadExactly(8)
            If hdr Is Nothing Then Return Nothing
            If first Then type = hdr(0) : status = hdr(1) : first = False
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            Dim body = ReadExactly(len - 8)
            If body Is Nothing Then Return Nothing
            data.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        Return data.ToArray()
    End Function

    Public Sub Run()
        Try
            Do
                Dim type = 0, status = 0
                Dim data = ReadMessage(type, status)
                If data Is Nothing Then Exit Do
                If (status And &H8) <> 0 OrElse (status And &H10) <> 0 Then ResetConnection((status And &H10) <> 0)
                Select Case type
                    Case 18 : PreLogin()
                    Case 16 : If Not Login(data) Then Exit Do
                    Case 1 : SqlBatch(data)
                    Case 3 : Rpc(data)
                    Case 14 : TransactionManager(data)
                    Case 6 : out.DoneToken(&HFD, &H20, 0, 0)
                    Case Else : out.Message(4002, 16, 1, "The incoming tabular data stream (TDS) protocol stream is incorrect.", "", 0) : out.DoneToken(&HFD, 2, 0, 0)
                End Select
                out.Send(s, packetSize)
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer stand-in: " & ex.ToString())
        Finally
            Try
                If session.TranCount > 0 Then session.RollbackTran()
            Catch
            End Try
            If session.Db IsNot Nothing Then session.Db.Dispose()
            client.Close()
        End Try
    End Sub

    Private Sub PreLogin()
        ' options: VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS; offsets are big-endian
        Dim opts = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            out.U8(i) : out.U8(offset >> 8) : out.U8(offset) : out.U8(0) : out.U8(opts(i).Length)
            offset += opts(i).Length
        Next
        out.U8(&HFF)
        For Each o In opts : out.Bytes(o) : Next
    End Sub

    Private Shared Function LoginText(data As Byte(), at As Integer) As String
        Dim off = BitConverter.ToUInt16(data, at), len = BitConverter.ToUInt16(data, at + 2)
        Return Encoding.Unicode.GetString(data, off, len * 2)
    End Function

    Private Function Login(data As Byte()) As Boolean
        Dim requested = BitConverter.ToInt32(data, 8)
        Dim userName = LoginText(data, 40)
        Dim pwOff = BitConverter.ToUInt16(data, 44), pwLen = BitConverter.ToUInt16(data, 46)
        Dim pw(pwLen * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim b = data(pwOff + i) Xor &HA5
            pw(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim language = LoginText(data, 64)
        Dim db = LoginText(data, 68)
        If db = "" Then db = "master"
        ' Only the one user name and password held in the shared fields are accepted, whereas SQL
        ' Server checks the login against its own logins and also allows Windows authentication.
        If userName <> User OrElse Encoding.Unicode.GetString(pw) <> Password Then
            out.Message(18456, 14, 1, "Login failed for user '" & userName & "'.", "", 1)
            out.DoneToken(&HFD, 2, 0, 0)
            out.Send(s, packetSize)
            Return False
        End If
        Try
            session.UseDatabase(db)
        Catch ex As SqlError
            out.Message(4060, 11, 1, "Cannot open database """ & db & """ requested by the login. The login failed.", "", 1)
            out.Message(18456, 14, 1, "Login failed for user '" & userName & "'.", "", 1)
            out.DoneToken(&HFD, 2, 0, 0)
            out.Send(s, packetSize)
            Return False
        End Try
        loginDb = session.DbName
        out.EnvChangeText(1, session.DbName, "master")
        out.Message(5701, 0, 2, "Changed database context to '" & session.DbName & "'.", "", 1)
        If language <> "" Then out.EnvChangeText(2, language, "")
        Dim coll(4) As Byte
        For i = 0 To 4 : coll(i) = CByte((ResultWriter.Collation >> (8 * i)) And &HFF) : Next
        out.EnvChange(7, coll, New Byte() {})
        out.Sized(&HAD, Sub()
                            out.U8(1) : out.Bytes(New Byte() {&H74, 0, 0, 4}) : out.BVarchar("Microsoft SQL Server") : out.Bytes(New Byte() {15, 0, 7, 208})
                        End Sub)
        Dim size = If(requested <= 0, 4096, Math.Min(Math.Max(requested, 512), 32767))
        out.EnvChangeText(4, CStr(size), CStr(packetSize))
        out.DoneToken(&HFD, 0, 0, 0)
        out.Send(s, packetSize)
        packetSize = size
        Return True
    End Function

    Private Sub ResetConnection(keepTran As Boolean)
        If session.TranCount > 0 AndAlso Not keepTran Then session.RollbackTran()
        If session.TranCount = 0 Then
            session.UseDatabase(loginDb) ' a fresh SQLite connection: temp tables go
        End If
        session.NoCount = False
        out.EnvChange(18, New Byte() {}, New Byte() {})
    End Sub

    Private Shared Function SkipHeaders(data As Byte()) As Integer
        Return BitConverter.ToInt32(data, 0)
    End Function

    Private Sub SqlBatch(data As Byte())
        Dim at = SkipHeaders(data)
        Dim sql = Encoding.Unicode.GetString(data, at, data.Length - at)
        session.RunBatch(sql, New Scope)
        out.DoneToken(&HFD, If(out.HadError, 2, 0), 0, 0)
    End Sub

    Private Sub TransactionManager(data As Byte())
        Dim at = SkipHeaders(data)
        Dim req = BitConverter.ToUInt16(data, at)
        Try
            Select Case req
                Case 5
                    session.BeginTran()
                    tranId += 1
                    out.EnvChange(8, BitConverter.GetBytes(tranId), New Byte() {})
                Case 7
                    session.CommitTran()
                    out.EnvChange(9, New Byte() {}, BitConverter.GetBytes(tranId))
                Case 8
                    session.RollbackTran()
                    out.EnvChange(10, New Byte() {}, BitConverter.GetBytes(tranId))
                ' Any other request, a save point included, fails here with error 8525, whereas
                ' SQL Server also handles save points and distributed-transaction requests.
                Case Else
                    Throw New SqlError(8525, 16, "Distributed transactions are not supported.")
            End Select
        Catch ex As SqlError
            out.Message(ex.Number, ex.Severity, ex.State, ex.Message, "", 1)
        End Try
        out.DoneToken(&HFD, If(out.HadError, 2, 0), 0, 0)
    End Sub

    Private Class RpcParam
        Public Name As String
        Public IsOutput As Boolean
        Public Type As SqlType
        Public Value As Object
    End Class

    Private Sub Rpc(data As Byte())
        Dim r As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        r.BaseStream.Position = SkipHeaders(data)
        Dim nameLen = r.ReadUInt16()
        Dim procName As String
        Dim procId = -1
        If nameLen = &HFFFF Then
            procId = r.ReadUInt16()
            ' Every procedure id is run as sp_executesql here, whereas SQL Server runs the special
            ' procedure that the id names, such as sp_prepare or sp_execute.
            procName = "sp_executesql"
        Else
            procName = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
        End If
        r.ReadUInt16() ' option flags
        Dim params As New List(Of RpcParam)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim p As New RpcParam
            p.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            p.IsOutput = (r.ReadByte() And 1) <> 0
            p.Value = ReadParamValue(r, p.Type)
            params.Add(p)
        End While
        Dim scope As New Scope With {.InProc = True}
        Try
            If procId = 10 OrElse String.Equals(procName, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                If params.Count > 1 AndAlso params(1).Value IsNot Nothing Then
                    Dim defs = SplitTop(Tokenize(CStr(params(1).Value)))
                    For i = 0 To defs.Count - 1
                        Dim k = 1
                        If defs(i)(k).IsWord("as") Then k += 1
                        Dim t = ReadType(defs(i), k)
                        Dim pname = defs(i)(0).Text
                        Dim arg = params.Skip(2).FirstOrDefault(Function(x) String.Equals(x.Name, pname, StringComparison.OrdinalIgnoreCase))
                        If arg Is Nothing AndAlso i + 2 < params.Count AndAlso params(i + 2).Name = "" Then arg = params(i + 2)
                        scope.Declare_(defs(i)(0).Text, t, If(arg Is Nothing, Nothing, arg.Value))
                    Next
                End If
                session.RunBatch(CStr(params(0).Value), scope)
                ' OUTPUT parameters come back with their final values, as for a procedure.
                For i = 2 To params.Count - 1
                    If params(i).IsOutput AndAlso scope.Vars.ContainsKey(params(i).Name) Then out.ReturnValue(i, params(i).Name, scope.Vars(params(i).Name).Type, scope.Vars(params(i).Name).Value)
                Next
                out.DoneToken(&HFE, If(out.HadError, 2, 0), &HE0, 0)
                Return
            End If
            Dim args = params.Select(Function(p) New CallArg With {.Name = If(p.Name = "", Nothing, p.Name), .Value = p.Value, .IsOutput = p.IsOutput}).ToList()
            Dim ret = 0
            Try
                ret = session.CallProcedure(procName, args)
            Catch ex As AbortBatch
                ret = -6
            End Try
            out.ReturnStatus(ret)
            For i = 0 To args.Count - 1
                If args(i).IsOutput Then out.ReturnValue(i, If(params(i).Name = "", "", params(i).Name), If(args(i).Type, params(i).Type), If(args(i).Type Is Nothing, params(i).Value, args(i).Value))
            Next
        Catch ex As SqlError
            out.Message(ex.Number, ex.Severity, ex.State, ex.Message, procName, 1)
        End Try
        out.DoneToken(&HFE, If(out.HadError, 2, 0), &HE0, 0)
    End Sub

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        Dim total = r.ReadUInt64()
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = r.ReadInt32()
            If n = 0 Then Exit Do
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Reads TYPE_INFO and the value of an RPC parameter.</summary>
    Private Shared Function ReadParamValue(r As BinaryReader, ByRef t As SqlType) As Object
        Dim tt = r.ReadByte()
        Select Case tt
            Case &H26 ' INTN
                Dim size = r.ReadByte()
                t = New SqlType(If(size = 1, "tinyint", If(size = 2, "smallint", If(size = 4, "int", "bigint"))))
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                Select Case len
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &H68 ' BITN
                r.ReadByte() : t = New SqlType("bit")
                Return If(r.ReadByte() = 0, Nothing, CObj(r.ReadByte() <> 0))
            Case &H6D ' FLTN
                r.ReadByte() : t = New SqlType("float")
                Dim len = r.ReadByte()
                Return If(len = 0, Nothing, If(len = 4, CObj(CDbl(r.ReadSingle())), CObj(r.ReadDouble())))
            Case &H6F ' DATETIMN
                r.ReadByte() : t = New SqlType("datetime")
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                If len = 4 Then Return New Date(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                Dim days = r.ReadInt32(), ticks = r.ReadUInt32()
                Return New Date(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3))
            Case &H28 ' DATEN
                t = New SqlType("date")
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                Dim b = r.ReadBytes(3)
                Return New Date(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
            Case &H2A ' DATETIME2N
                ' A datetime2 parameter is typed as datetime here, though its value keeps the
                ' fractional ticks, whereas SQL Server keeps it as datetime2.
                Dim scale = r.ReadByte() : t = New SqlType("datetime")
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                Dim b = r.ReadBytes(len)
                Dim time As Long = 0
                For i = len - 4 To 0 Step -1 : time = (time << 8) Or b(i) : Next
                Dim days = b(len - 3) Or (CInt(b(len - 2)) << 8) Or (CInt(b(len - 1)) << 16)
                Return New Date(1, 1, 1).AddDays(days).AddTicks(time * CLng(Math.Pow(10, 7 - scale)))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadByte()
                Dim prec = r.ReadByte(), scale = r.ReadByte()
                t = New SqlType("decimal", 0, prec, scale)
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                Dim sign = r.ReadByte()
                Dim b = r.ReadBytes(len - 1)
                Dim parts(3) As Integer
                For i = 0 To Math.Min(b.Length, 12) - 1 : parts(i \ 4) = parts(i \ 4) Or (CInt(b(i)) << (8 * (i Mod 4))) : Next
                Return New Decimal(parts(0), parts(1), parts(2), sign = 0, scale)
            Case &H24 ' GUIDN
                r.ReadByte() : t = New SqlType("uniqueidentifier")
                Dim len = r.ReadByte()
                Return If(len = 0, Nothing, CObj(New Guid(r.ReadBytes(16))))
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF ' (var)binary, (var)char, n(var)char
                Dim maxLen = r.ReadUInt16()
                Dim isChar = tt <> &HA5 AndAlso tt <> &HAD
                Dim unicode = tt = &HE7 OrElse tt = &HEF
                If isChar Then r.ReadBytes(5)
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = ReadPlp(r)
                Else
                    Dim len = r.ReadUInt16()
                    b = If(len = &HFFFF, Nothing, r.ReadBytes(len))
                End If
                Dim size = If(maxLen = &HFFFF, -1, If(unicode, maxLen \ 2, CInt(maxLen)))
                If Not isChar Then t = New SqlType("varbinary", size) : Return b
                ' Every character parameter, varchar and char included, is typed nvarchar here,
                ' whereas SQL Server keeps the type the client sent.
                t = New SqlType("nvarchar", size)
                If b Is Nothing Then Return Nothing
                Return If(unicode, Encoding.Unicode.GetString(b), Encoding.GetEncoding(1252).GetString(b))
            Case &HF1 ' XML
                If r.ReadByte() <> 0 Then
                    r.ReadBytes(r.ReadByte() * 2) : r.ReadBytes(r.ReadByte() * 2) : r.ReadBytes(r.ReadUInt16() * 2)
                End If
                t = New SqlType("xml", -1)
                Dim b = ReadPlp(r)
                If b Is Nothing Then Return Nothing
                Dim text = Encoding.Unicode.GetString(b)
                Return If(text.Length > 0 AndAlso text(0) = ChrW(&HFEFF), text.Substring(1), text)
            Case &H23, &H63, &H22 ' text, ntext, image
                r.ReadInt32()
                If tt <> &H22 Then r.ReadBytes(5)
                Dim len = r.ReadInt32()
                t = If(tt = &H22, New SqlType("varbinary", -1), New SqlType("nvarchar", -1))
                If len = -1 Then Return Nothing
                Dim b = r.ReadBytes(len)
                Return If(tt = &H22, CObj(b), If(tt = &H63, Encoding.Unicode.GetString(b), Encoding.GetEncoding(1252).GetString(b)))
            Case Else
                ' Other types, such as money, time, datetimeoffset or table-valued parameters, are
                ' refused with error 8016, whereas SQL Server accepts them.
                Throw New SqlError(8016, 16, "The incoming TDS RPC protocol stream is incorrect. Type 0x" & tt.ToString("X2") & " is not supported.")
        End Select
    End Function
End Class
