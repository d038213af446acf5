Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Namespace MSSQL
''' <summary>
''' Wraps a single SqlConnection. Instances are built only by OpenConnection or CloneConnection,
''' because the constructor is private. SQL text, stored procedures and transaction statements all
''' run on that one connection. Other methods build SQL literals and write rows to the SystemLog
''' table.
''' </summary>
Public Class Db
#Region "Member"
    ''' <summary>
    ''' Fixed culture, fetched by its numeric identifier. GetStringFormParam uses it for decimals
    ''' and the fallback conversion, so the SQL text does not change with the current thread's
    ''' culture.
    ''' </summary>
    Private Shared sqlCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo(1033)

    ''' <summary>
    ''' Declared WithEvents so that gcn_InfoMessage receives its messages. ConnectToDB sets it only
    ''' after Open succeeds, and every command in this class runs on it.
    ''' </summary>
    Public WithEvents gcn As SqlConnection
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Left empty on purpose: the factory methods call ConnectToDB on the new instance before
    ''' handing it out.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Opens a second SqlConnection from the same connection string and user id. The copy has its
    ''' own session, spid and transaction counter, so transactions on one do not affect the other.
    ''' Any connect failure from ConnectToDB propagates to the caller.
    ''' </summary>
    Public Function CloneConnection() As Db
        Dim newDb As New Db()

        newDb._cs = _cs
        newDb._userId = _userId
        newDb.ConnectToDB(_cs)

        Return newDb
    End Function

    ''' <summary>
    ''' Returns 1 when no connection was ever set, and 0 when the connection is not open or closes
    ''' without error. Returns 16 when ClearPool or Close throws; in that case the exception is
    ''' handed back in fEx, which is otherwise left unchanged.
    ''' </summary>
    Public Function CloseConnection(poolClear As Boolean, ByRef fEx As Exception) As Integer
        CloseConnection = 0

        If gcn Is Nothing Then
            Return 1 'already closed
        End If

        If gcn.State <> ConnectionState.Open Then
            Return 0 'already closed
        End If

        Try
            If poolClear Then
                SqlConnection.ClearPool(gcn)
            End If
            gcn.Close()
        Catch ex As Exception
            fEx = ex
            CloseConnection = 16
        End Try
    End Function

    ''' <summary>
    ''' Only an opened connection is ever stored in gcn. If Open fails, the original exception is
    ''' rethrown and gcn keeps its previous value. The spid can be read only after gcn is set,
    ''' because SQLExecScalar runs on gcn.
    ''' </summary>
    Private Sub ConnectToDB(cs As String)
        Dim newcon As New SqlConnection
        Dim fEx As Exception = Nothing

        newcon.ConnectionString = cs
        Try
            newcon.Open()
            gcn = newcon
        Catch ex As Exception
            newcon = Nothing
            fEx = ex
        End Try

        If Not fEx Is Nothing Then
            Throw fEx
        End If

        ' Without this setting, user errors would be raised as exceptions rather than routed to
        ' gcn_InfoMessage. The SQLExecNQ overloads rely on the handler to fill _infoError.
        newcon.FireInfoMessageEventOnUserErrors = True

        Try
            ' A timeout of -1 keeps the adapter's default command timeout. A failure here is
            ' wrapped in a DbException, unlike an Open failure.
            _spid = CInt(SQLExecScalar("select @@spid", False, -1))
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then
            Throw New DbException("SE01002E_SQL_READSPID_FAILED", Nothing, fEx)
        End If
    End Sub

    Private Sub gcn_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs) Handles gcn.InfoMessage
        ' With FireInfoMessageEventOnUserErrors, errors of severity 11 to 16 come here, not as exceptions.
        For Each er As SqlError In e.Errors
            ' Only the last qualifying message of each event is kept, because earlier ones are
            ' overwritten. The SQLExecNQ overloads clear the field before executing and turn a
            ' non-Nothing value into an exception; SQLExecScalar neither clears nor checks it.
            If er.Class > 10 Then _infoError = er.Message
        Next
    End Sub

    ''' <summary>
    ''' Last user-error text captured by gcn_InfoMessage; Nothing means no error since the last
    ''' reset.
    ''' </summary>
    Private _infoError As String

    Private _cs As String
    ''' <summary>
    ''' Server session id, read once when the connection is opened.
    ''' </summary>
    Private _spid As Integer

    ''' <summary>
    ''' Count kept locally by the Tran* methods. It does not see BEGIN TRAN or COMMIT sent inside
    ''' query text; TranGetTranCount re-syncs it from the server.
    ''' </summary>
    Private _TranCountEstimate As Integer

    ''' <summary>
    ''' Same as the two-argument overload with an empty prefix, so the result is the bare literal.
    ''' </summary>
    Public Shared Function GetStringFormParam(param As Object) As String
        Return GetStringFormParam(param, "")
    End Function

    ''' <summary>
    ''' Appends the SQL literal for param to str, adding ", " first when str is not empty. For
    ''' example, GetStringFormParam(5, "N'a'") gives "N'a', 5". Nothing, DBNull and empty strings
    ''' become null.
    ''' </summary>
    Public Shared Function GetStringFormParam(param As Object, str As String) As String
        If str <> "" Then
            str = str + ", "
        End If

        If param Is Nothing OrElse IsDBNull(param) OrElse (TypeOf param Is String Or TypeOf param Is Char) AndAlso param = "" Then
            str = str + "null"
        ElseIf TypeOf param Is String Then
            ' Strings are trimmed, so a whitespace-only value becomes null and surrounding spaces
            ' are dropped from the literal.
            param = CStr(param).Trim()
            If param = "" Then
                str = str + "null"
            Else
                ' Single quotes are doubled inside the N'...' Unicode literal, so O'Brien becomes
                ' N'O''Brien'.
                Dim sqlStr = CStr(param.Replace("'", "''"))
                str = str + "N'" + sqlStr + "'"
            End If
        ElseIf TypeOf param Is Char Then
            ' A Char with code 0 is written as null instead of being quoted.
            If Asc(param) <> 0 Then
                If param <> "" Then
                    str = str & ("N'" & CStr(param).Replace("'", "''") & "'")
                Else
                    str = str + "null"
                End If
            Else
                str = str + "null"
            End If
        ElseIf TypeOf param Is Date Then
            ' Builds the literal in the form 'yyyyMMdd HH:mm:ss.fff'. Month, day and time parts
            ' are zero-padded (month 3 becomes 03); the year is written as is.
            str = str & "'" & CDate(param).Year & Format(CDate(param).Month, "00") & Format(CDate(param).Day, "00") & " " & Format(CDate(param).Hour, "00") & ":" & Format(CDate(param).Minute, "00") & ":" & Format(param.Second, "00") & "." & Format(param.Millisecond, "000") & "'"
        ElseIf TypeOf param Is Boolean Then
            ' Booleans become 1 or 0.
            str = str & IIf(CBool(param), 1, 0)
        ElseIf TypeOf param Is Decimal Then
            str = str + CDec(param).ToString(sqlCulture)
        ElseIf TypeOf param Is Guid Then
            ' Guids are quoted in their standard string form.
            str = str & "'" & param.ToString & "'"
        ElseIf TypeOf param Is Array Then
            ' Each element is read as a Byte and written as two uppercase hex digits after 0x. For
            ' example, bytes 10 and 255 give 0x0AFF, and Hex(10) = "A" is padded to "0A".
            Dim byteArr As Array = CType(param, Array)
            Dim hexValue As New StringBuilder(byteArr.Length * 2)

            For Each b As Byte In byteArr
                If b < 16 Then
                    hexValue.Append("0" + Hex(b))
                Else
                    hexValue.Append(Hex(b))
                End If
            Next
            str = str + "0x" + hexValue.ToString()
        Else
            ' Integers, doubles and all remaining types go through Convert.ToString with the fixed
            ' culture.
            str = str + Convert.ToString(param, sqlCulture)
        End If

        Return str
    End Function

    ''' <summary>
    ''' Threads str through GetStringFormParam, first over params and then over addParams, to build
    ''' one comma-separated list. Nothing or empty arrays add nothing. For example, {1, "x"} and
    ''' {Nothing} give "1, N'x', null".
    ''' </summary>
    Public Shared Function GetStringFormParams(params As Object(), addParams As Object()) As String
        Dim str As String = ""
        Dim i As Integer

        If Not params Is Nothing AndAlso params.Length <> 0 Then
            i = 0
            While i <= params.Length - 1
                str = GetStringFormParam(params(i), str)
                i += 1
            End While
        End If

        If Not addParams Is Nothing AndAlso addParams.Length <> 0 Then
            i = 0

            While i <= addParams.Length - 1
                str = GetStringFormParam(addParams(i), str)
                i += 1
            End While
        End If

        Return str
    End Function

    ''' <summary>
    ''' Returns a connected Db whose _cs and _userId are still unset; the public overload fills them
    ''' in.
    ''' </summary>
    Private Shared Function OpenConnection(cs As String) As Db
        Dim oDB As New Db

        oDB.ConnectToDB(cs)

        Return oDB
    End Function

    ''' <summary>
    ''' Stores the connection string and user id only after the connect succeeds. CloneConnection
    ''' needs _cs, and WriteSystemLog writes _userId into each log row.
    ''' </summary>
    Public Shared Function OpenConnection(cs As String, userId As Int16) As Db
        Dim oDB As Db = OpenConnection(cs)

        oDB._cs = cs
        oDB._userId = userId

        Return oDB
    End Function

    Public Function OpenReader(query As String, reader As IDbReader) As Reader
        ' Hands the Reader constructor a new adapter on this connection, together with the
        ' caller's IDbReader.
        Return New Reader(New SqlDataAdapter(query, gcn), reader)
    End Function

    ''' <summary>
    ''' When inTran is set, the query is placed between BEGIN TRAN and COMMIT on separate lines
    ''' before it is passed to Reader.ReadSync with this Db.
    ''' </summary>
    Public Function ReadSync(query As String, inTran As Boolean, timeout As Integer) As List(Of Object())
        If inTran Then
            query = "BEGIN TRAN" & vbNewLine & query & vbNewLine & "COMMIT"
        End If

        Return Reader.ReadSync(query, Me, timeout)
    End Function

    ''' <summary>
    ''' Builds "EXEC name literals" from GetStringFormParams, optionally wrapped in BEGIN TRAN and
    ''' COMMIT. For example, spName x with params {1, "a"} gives EXEC x 1, N'a'.
    ''' </summary>
    Public Function ReadSyncSPWithResult(spName As String, params As Object(), inTran As Boolean, timeout As Integer) As List(Of Object())
        Dim sql As New StringBuilder

        If inTran Then sql.Append("BEGIN TRAN").AppendLine()
        sql.Append("EXEC ").Append(spName).Append(" ").Append(GetStringFormParams(params, Nothing)).AppendLine()
        If inTran Then sql.Append("COMMIT").AppendLine()

        Return Reader.ReadSync(sql.ToString, Me, timeout)
    End Function

    ''' <summary>
    ''' Runs a stored procedure whose parameter list comes from ObjectCache, fills every result set
    ''' into result, and returns Params(0) as an integer. The prepare, fill and output-copy stages
    ''' each raise their own DbException code, carrying spName.
    ''' </summary>
    Public Function SQLExecCLM(spName As String, ByRef params As Object(), ByRef result As DataSet) As Integer
        Dim ada As SqlDataAdapter = Nothing
        Dim ds As New DataSet
        Dim sp As ObjectCache.SQLSPPrepares = Nothing
        Dim fEx As Exception = Nothing

        Try
            sp = CType(ObjectCache.GetStoredProcedurePrepares(spName, gcn, params), ObjectCache.SQLSPPrepares)
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then
            Throw New DbException("SE01061E_SQL_CLM_PREPARE_ERROR", New String() {spName}, fEx)
        End If

        ' The command text is taken from sp.SPName, not from spName.
        ada = New SqlDataAdapter(sp.SPName, gcn)
        ada.SelectCommand.Parameters.AddRange(sp.Params)
        ' A CommandTimeout of 0 lets the procedure run with no time limit.
        ada.SelectCommand.CommandTimeout = 0
        ada.SelectCommand.CommandType = CommandType.StoredProcedure

        Try
            ada.Fill(ds)
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then
            Throw New DbException("SE01062E_SQL_CLM_FILL_ERROR", New String() {spName}, fEx)
        Else
            ada.Dispose()
            ada = Nothing

            result = ds
            SQLExecCLM = CInt(sp.Params(0).Value)

            Try
                If sp.ExistOutputParam Then
                    ' params(i) pairs with sp.Params(i + 1) because slot 0 holds the value
                    ' returned as the result. Non-input values are copied back as strings, and
                    ' DBNull becomes Nothing.
                    For i As Integer = 0 To params.Length - 1
                        Dim param As SqlParameter = sp.Params(i + 1)
                        If param.Direction <> ParameterDirection.Input Then
                            params(i) = CStr(If(Not IsDBNull(param.Value), param.Value, Nothing))
                        End If
                    Next
                End If
            Catch ex As Exception
                fEx = ex
            End Try

            If Not fEx Is Nothing Then
                Throw New DbException("SE01063L_SQL_CLM_OUTPARAMS_ERROR", New String() {spName}, fEx)
            End If
        End If
    End Function

    Public Function SQLExecNQ(qryText As String, ByRef params As Object(), isOutput As Byte()) As Integer
        Dim fEx As Exception = Nothing
        Dim ada As New SqlDataAdapter(qryText, gcn)

        If Not params Is Nothing AndAlso params.Length > 0 Then
            If isOutput Is Nothing OrElse isOutput.Length <> params.Length Then Throw New DbException("SE01052L_SQL_NQPARAM_OUTPUT_COUNT_DIFF")

            For i As Integer = 0 To params.Length - 1
                Dim p As SqlParameter

                If params(i) Is Nothing Then
                    p = New SqlParameter("@p" & CStr(i), DBNull.Value)
                Else
                    p = New SqlParameter("@p" & CStr(i), params(i))

                    ' Byte arrays inferred as VarBinary are switched to the Image type.
                    If p.SqlDbType = SqlDbType.VarBinary Then
                        p.SqlDbType = SqlDbType.Image
                        p.DbType = DbType.Binary
                    End If
                End If

                If Not isOutput Is Nothing Then
                    If isOutput(i) = 1 Then p.Direction = ParameterDirection.Output
                End If

                ada.SelectCommand.Parameters.Add(p)
            Next
        End If

        ada.SelectCommand.CommandTimeout = 0

        ' Cleared first so that a message left from an earlier command cannot fail this one.
        _infoError = Nothing
        Try
            SQLExecNQ = ada.SelectCommand.ExecuteNonQuery()
        Catch ex As Exception
            fEx = ex
        End Try
        ' A user error that arrived as an info message, not an exception, is raised here, and both
        ' kinds get the same DbException code.
        If fEx Is Nothing AndAlso Not _infoError Is Nothing Then fEx = New Exception(_infoError)

        If Not fEx Is Nothing Then
            Throw New DbException("SE01053E_SQL_NQPARAM_EXEC_ERROR", Nothing, fEx)
        End If

        If Not params Is Nothing Then
            For i As Integer = 0 To params.Length - 1
                ' Parameters(i) matches params(i) because the parameters were added in the same
                ' order.
                If isOutput(i) = 1 Then params(i) = If(IsDBNull(ada.SelectCommand.Parameters(i).Value), Nothing, ada.SelectCommand.Parameters(i).Value)
            Next
        End If

        ada.Dispose()
        ada = Nothing
    End Function

    ''' <summary>
    ''' Runs batch text and returns ExecuteNonQuery's row count. With inTran the text is wrapped in
    ''' BEGIN TRAN and COMMIT. A negative timeout keeps the adapter's default; 0 means no limit.
    ''' </summary>
    Public Function SQLExecNQ(qryText As String, inTran As Boolean, timeout As Integer) As Integer
        Dim fEx As Exception = Nothing
        Dim ada As SqlDataAdapter

        SQLExecNQ = 0
        If inTran Then qryText = "BEGIN TRAN" & vbNewLine & qryText & vbNewLine & "COMMIT" & vbNewLine
        ada = New SqlDataAdapter(qryText, gcn)
        If timeout >= 0 Then ada.SelectCommand.CommandTimeout = timeout
        _infoError = Nothing
        Try
            SQLExecNQ = ada.SelectCommand.ExecuteNonQuery()
        Catch ex As Exception
            fEx = ex
        End Try
        If fEx Is Nothing AndAlso Not _infoError Is Nothing Then fEx = New Exception(_infoError)

        If Not fEx Is Nothing Then
            Throw New DbException("SE01051E_SQL_NQ_ERROR", Nothing, fEx)
        End If

        ada.Dispose()
        ada = Nothing
    End Function

    ''' <summary>
    ''' Returns the first column of the first row. The adapter is disposed before any error is
    ''' rethrown, and the error is rethrown as is, not wrapped. Timeout handling matches SQLExecNQ.
    ''' </summary>
    Public Function SQLExecScalar(qryText As String, inTran As Boolean, timeout As Integer) As Object
        Dim fEx As Exception = Nothing
        Dim result As Object = Nothing

        If inTran Then
            qryText = "BEGIN TRAN" & vbNewLine & qryText & vbNewLine & "COMMIT" & vbNewLine
        End If

        Dim ada As New SqlDataAdapter(qryText, gcn)

        If timeout >= 0 Then
            ada.SelectCommand.CommandTimeout = timeout
        End If

        Try
            result = ada.SelectCommand.ExecuteScalar()
        Catch ex As Exception
            fEx = ex
        End Try

        ada.Dispose()
        ada = Nothing

        If Not fEx Is Nothing Then Throw fEx

        Return result
    End Function

    ''' <summary>
    ''' Works like SQLExecCLM but without a result set or DbException wrapping, so failures reach
    ''' the caller unchanged. Output values are copied back as objects, not strings, with DBNull
    ''' mapped to Nothing.
    ''' </summary>
    Public Function SQLExecSP(spName As String, ByRef params As Object()) As Integer
        Dim ada As SqlDataAdapter = Nothing
        Dim sp As ObjectCache.SQLSPPrepares

        sp = CType(ObjectCache.GetStoredProcedurePrepares(spName, gcn, params), ObjectCache.SQLSPPrepares)

        ada = New SqlDataAdapter(spName, gcn)
        ada.SelectCommand.Parameters.AddRange(sp.Params)
        ada.SelectCommand.CommandTimeout = 0
        ada.SelectCommand.CommandType = CommandType.StoredProcedure
        ada.SelectCommand.ExecuteNonQuery()

        ada.Dispose()
        ada = Nothing

        SQLExecSP = CInt(sp.Params(0).Value)

        If sp.ExistOutputParam Then 'read all output params
            For i As Integer = 0 To params.Length - 1
                Dim param As SqlParameter = sp.Params(i + 1)

                If param.Direction <> ParameterDirection.Input Then
                    params(i) = If(Not IsDBNull(param.Value), param.Value, Nothing)
                End If
            Next
        End If
    End Function

    Public Function SQLGetDataSet(qryText As String, ByRef params As Object()) As DataSet
        Dim ada As SqlDataAdapter
        Dim ds As New DataSet

        ada = New SqlDataAdapter(qryText, gcn)
        If Not params Is Nothing AndAlso params.Length > 0 Then
            For i As Integer = 0 To params.Length - 1
                Dim p As SqlParameter = If(params(i) Is Nothing, New SqlParameter("@p" & CStr(i), DBNull.Value), New SqlParameter("@p" & CStr(i), params(i)))
                ada.SelectCommand.Parameters.Add(p)
            Next
        End If

        ada.SelectCommand.CommandTimeout = 0
        ada.Fill(ds)

        ada.Dispose()
        ada = Nothing

        Return ds
    End Function

    ''' <summary>
    ''' Fills only the query's first result set into a new table, with no command time limit.
    ''' </summary>
    Public Function SQLGetDataTable(qryText As String) As DataTable
        SQLGetDataTable = New DataTable

        Dim ada As New SqlDataAdapter(qryText, gcn)
        ada.SelectCommand.CommandTimeout = 0
        ada.Fill(SQLGetDataTable)
        ada.Dispose()
        ada = Nothing
    End Function

    Public Function SQLGetDataTable(qryText As String, ByRef params As Object()) As DataTable
        SQLGetDataTable = New DataTable

        Dim ada As New SqlDataAdapter(qryText, gcn)

        If Not params Is Nothing AndAlso params.Length > 0 Then
            For i As Integer = 0 To params.Length - 1
                Dim p As SqlParameter = If(params(i) Is Nothing, New SqlParameter("@p" & CStr(i), DBNull.Value), New SqlParameter("@p" & CStr(i), params(i)))
                ada.SelectCommand.Parameters.Add(p)
            Next
        End If

        ada.SelectCommand.CommandTimeout = 0
        ada.Fill(SQLGetDataTable)
        ada.Dispose()
        ada = Nothing
    End Function

    ''' <summary>
    ''' FillSchema with SchemaType.Source returns the columns and key information of the query's
    ''' result, but no rows.
    ''' </summary>
    Public Function SQLGetDataTableSchema(qryText As String, ByRef params As Object()) As DataTable
        SQLGetDataTableSchema = New DataTable

        Dim ada As New SqlDataAdapter(qryText, gcn)

        If Not params Is Nothing AndAlso params.Length > 0 Then
            For i As Integer = 0 To params.Length - 1
                Dim p As SqlParameter = If(params(i) Is Nothing, New SqlParameter("@p" & CStr(i), DBNull.Value), New SqlParameter("@p" & CStr(i), params(i)))
                ada.SelectCommand.Parameters.Add(p)
            Next
        End If

        ada.SelectCommand.CommandTimeout = 0
        ada.FillSchema(SQLGetDataTableSchema, SchemaType.Source)
        ada.Dispose()
        ada = Nothing
    End Function

    ''' <summary>
    ''' Joins the conditions "column = literal" with AND. Substring(5) strips the leading " AND ",
    ''' so columns {A, B} with values {1, "x"} give DELETE FROM T WHERE A = 1 AND B = N'x'.
    ''' </summary>
    Public Function SQLRawDelete(tableName As String, columns As String(), values As Object(), inTran As Boolean, timeout As Integer) As Object
        If columns Is Nothing Or values Is Nothing Or tableName Is Nothing Then Throw New DbException("SE01031L_SQL_RAW_DELETE_NULLPARAM")
        If columns.Length <> values.Length Then Throw New DbException("SE01032L_SQL_RAW_DELETE_DIFFPARAMCOUNT")

        Dim sql As String = ""
        Dim str As String = ""

        For i As Integer = 0 To columns.Length - 1
            str += " AND " & columns(i) & " = " & GetStringFormParam(values(i), "") & vbNewLine
        Next
        str = str.Substring(5)

        sql = "DELETE FROM " & tableName
        If str <> "" Then sql = sql & " WHERE " & str

        Return SQLExecNQ(sql, inTran, timeout)
    End Function

    ''' <summary>
    ''' Builds INSERT INTO table (cols) SELECT literals, so columns {A, B} with data {1, "x"} give
    ''' INSERT INTO T (A, B) SELECT 1, N'x'. Every failure from SQLExecNQ arrives as a DbException
    ''' and is rethrown.
    ''' </summary>
    Public Function SQLRawInsert(tableName As String, columns As String(), data As Object(),
            reloadCols As String(), inTran As Boolean, timeout As Integer) As Object()
        Dim sqlcols As String = ""
        Dim sql As String = ""
        Dim fEx As DbException = Nothing

        If columns Is Nothing Or data Is Nothing Or tableName Is Nothing Then Throw New DbException("SE01031L_SQL_RAW_INSERT_NULLPARAM")
        If columns.Length <> data.Length Then Throw New DbException("SE01032L_SQL_RAW_INSERT_DIFFPARAMCOUNT")

        For i As Integer = 0 To columns.Length - 1
            sqlcols += ", " & columns(i)
        Next
        sql = "INSERT INTO " & tableName & " (" & sqlcols.Substring(2) &
        ") SELECT " & GetStringFormParams(data, Nothing)

        Try
            SQLExecNQ(sql, inTran, timeout)
        Catch dbEx As DbException
            fEx = dbEx
        Catch ex As Exception
        End Try

        If Not fEx Is Nothing Then Throw fEx

        ' Without reloadCols, nothing is read back after the insert.
        If reloadCols Is Nothing OrElse reloadCols.Length <= 0 Then Return Nothing
        Dim dt As New DataTable                     'reload data
        Dim reloadValues(0 To reloadCols.Length - 1) As Object
        Dim rowId As String = Nothing

        sql = ""
        For i As Integer = 0 To reloadCols.Length - 1
            If sql <> "" Then sql += ", "
            sql += reloadCols(i)
        Next
        For i As Integer = 0 To columns.Length - 1
            ' The RowID value is looked up case-insensitively among the inserted columns; if none
            ' is found, rowId stays Nothing and becomes the literal null.
            If columns(i).ToUpper = "ROWID" Then
                rowId = data(i).ToString
                Exit For
            End If
        Next

        sql = "SELECT " & sql & " FROM [" & tableName & "] WHERE RowID = " & GetStringFormParam(rowId, "")
        Dim ada As New SqlDataAdapter(sql, gcn)
        ada.SelectCommand.CommandType = CommandType.Text
        ada.SelectCommand.CommandTimeout = 0
        ada.Fill(dt)
        ada.Dispose()
        ada = Nothing
        ' The reload must match exactly one row. Values are returned in the same order as
        ' reloadCols.
        If dt.Rows.Count <> 1 Then Throw New DbException("SE01033L_SQL_RAW_INSERT_RELOADCOUNT")

        Dim row = dt.Rows(0)

        For i As Integer = 0 To reloadCols.Length - 1
            reloadValues(i) = row(i)
        Next

        Return reloadValues
    End Function

    ''' <summary>
    ''' Only pairs whose IsDiff is set go into SET, while every key pair goes into the WHERE clause,
    ''' joined by AND. Returns 0 without running anything when updatePairs is empty or no pair
    ''' differs. Each fragment ends with a newline, so AND starts a new line.
    ''' </summary>
    Public Function SQLRawUpdate(tableName As String, updatePairs As UpdatePair(), keyPairs As UpdatePair(),
            inTran As Boolean, timeout As Integer) As Integer
        Dim cols As String = ""
        Dim str As String = ""
        Dim sql As String = ""

        If updatePairs Is Nothing OrElse updatePairs.Length = 0 Then Return 0

        For Each pair As UpdatePair In updatePairs
            If pair.IsDiff Then
                If cols.Length <> 0 Then cols = cols & ", "
                cols = cols & pair.PropName & " = " & GetStringFormParam(pair.NewVal, "") & vbNewLine
            End If
        Next

        For Each pair As UpdatePair In keyPairs
            If str.Length <> 0 Then str = str + "AND "
            str = str & pair.PropName & " = " & GetStringFormParam(pair.NewVal, "") & vbNewLine
        Next

        ' The WHERE text has already been built at this point, but an empty SET list still ends
        ' the call here.
        If cols = "" Then Return 0

        sql = "UPDATE " & tableName & vbNewLine & "SET " & cols &
        IIf(str <> "", "WHERE " & str, "")

        Return SQLExecNQ(sql, inTran, timeout)
    End Function

    ''' <summary>
    ''' keyValues(i) is read for each keyNames(i). When keyNames is Nothing, the update has no WHERE
    ''' clause and affects every row.
    ''' </summary>
    Public Function SQLRawUpdate(tableName As String, colNames As String(), colValues As Object(),
            keyNames As String(), keyValues As Object(), inTran As Boolean, timeout As Integer) As Integer
        If colNames Is Nothing Or colValues Is Nothing Or tableName Is Nothing Then Throw New DbException("SE01021L_SQL_RAW_UPDATE_NULLPARAM")
        If colNames.Length <> colValues.Length Then Throw New DbException("SE01022L_SQL_RAW_UPDATE_DIFFPARAMCOUNT")

        Dim sql As String = ""
        Dim colstr As String = ""
        Dim str As String = ""

        For i As Integer = 0 To colNames.Length - 1
            colstr += ", " & colNames(i) & " = " & GetStringFormParam(colValues(i), "") & vbNewLine
        Next

        ' Drops the leading ", " of the first assignment.
        colstr = colstr.Substring(2)

        If Not keyNames Is Nothing Then
            For i As Integer = 0 To keyNames.Length - 1
                If i <> 0 Then str = str & "AND "
                str = str & keyNames(i) & " = " & GetStringFormParam(keyValues(i), "") & vbNewLine
            Next
        End If

        sql = "UPDATE " & tableName & vbNewLine & "SET " & colstr
        If str <> "" Then sql = sql & "WHERE" & vbNewLine & str
        Return SQLExecNQ(sql, inTran, timeout)
    End Function

    ''' <summary>
    ''' Updates the row whose rowid equals rid and returns the updated row count read back through
    ''' SQLExecScalar. When updateDate is given, a row whose updatedate differs is not changed, and
    ''' the result is 0.
    ''' </summary>
    Public Function SQLRawUpdate(tableName As String, rid As Guid, updateDate As Date, columns As String(),
            data As Object(), inTran As Boolean, timeout As Integer) As Integer
        Dim sql As String = ""
        Dim colstr As String = ""

        If columns Is Nothing Or data Is Nothing Or tableName Is Nothing Then Throw New DbException("SE01021L_SQL_RAW_UPDATE_NULLPARAM")
        If columns.Length <> data.Length Then Throw New DbException("SE01022L_SQL_RAW_UPDATE_DIFFPARAMCOUNT")

        For i As Integer = 0 To columns.Length - 1
            colstr += ", " & columns(i) & " = " & GetStringFormParam(data(i), "") & vbNewLine
        Next
        ' colstr ends with a newline, so WHERE starts on its own line.
        sql = "UPDATE " & tableName & vbNewLine & "SET " &
                colstr.Substring(2) & "WHERE rowid = '" & rid.ToString & "'"
        ' Zero ticks is the default Date, which skips the updatedate condition.
        If updateDate.Ticks <> 0 Then sql = sql & " AND updatedate = " & GetStringFormParam(updateDate, "")
        ' Appended to the same batch so that the scalar result is the UPDATE's row count.
        sql += " SELECT @@ROWCOUNT"

        Return CInt(SQLExecScalar(sql, inTran, timeout))
    End Function

    Public Sub TranBegin()
        TranBegin(IsolationLevel.Unspecified)
    End Sub

    ''' <summary>
    ''' Sets the session isolation level first, unless the level is Unspecified, and then sends
    ''' BEGIN TRAN. The counter is raised only after BEGIN succeeds. Either failure is wrapped in
    ''' the same DbException.
    ''' </summary>
    Public Sub TranBegin(iso As IsolationLevel)
        Dim fEx As Exception = Nothing

        Try
            If iso <> IsolationLevel.Unspecified Then
                TranSetIsoLevel(iso)
            End If
        Catch ex As Exception
            fEx = ex
        End Try
        If fEx Is Nothing Then
            Try
                SQLExecNQ("BEGIN TRAN", False, -1)
                _TranCountEstimate += 1
            Catch ex As Exception
                fEx = ex
            End Try
        End If

        If Not fEx Is Nothing Then Throw New DbException("SE01083E_SQL_TRAN_BEGIN_FAILED", Nothing, fEx)
    End Sub

    ''' <summary>
    ''' Lowers the counter by one per successful COMMIT, so each nested TranBegin needs its own
    ''' TranCommit.
    ''' </summary>
    Public Sub TranCommit()
        Dim fEx As Exception = Nothing

        Try
            SQLExecNQ("COMMIT", False, -1)
            _TranCountEstimate -= 1
        Catch ex As Exception
            fEx = ex
        End Try
        If Not fEx Is Nothing Then Throw New DbException("SE01084E_SQL_TRAN_COMMIT_FAILED", Nothing, fEx)
    End Sub

    Public Sub TranCommitAll()
        Dim fEx As Exception = Nothing

        Try
            SQLExecNQ("WHILE @@TRANCOUNT > 0 COMMIT", False, -1)
            _TranCountEstimate = 0
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then Throw New DbException("SE01085E_SQL_TRAN_COMMITALL_FAILED", Nothing, fEx)
    End Sub

    Public Function TranGetTranCount() As Integer
        Dim fEx As Exception = Nothing

        TranGetTranCount = -1

        Try
            TranGetTranCount = CInt(SQLExecScalar("SELECT @@TRANCOUNT", False, -1))
            _TranCountEstimate = TranGetTranCount
        Catch ex As Exception
            fEx = ex
        End Try
        If Not fEx Is Nothing Then Throw New DbException("SE01087E_SQL_TRAN_GETCOUNT_FAILED", Nothing, fEx)
    End Function

    Public Sub TranRollback()
        Dim fEx As Exception = Nothing

        Try
            ' ROLLBACK ends every nesting level at once, hence the counter is set to 0; the IF
            ' guard skips it when no transaction is open.
            SQLExecNQ("IF @@TRANCOUNT > 0 ROLLBACK", False, -1)
            _TranCountEstimate = 0
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then Throw New DbException("SE01086E_SQL_TRAN_ROLLBACK_FAILED", Nothing, fEx)
    End Sub

    ''' <summary>
    ''' Only four levels map to statements; any other level, including Unspecified, throws before
    ''' any SQL is sent. The setting stays in effect for the rest of the session.
    ''' </summary>
    Public Sub TranSetIsoLevel(iso As IsolationLevel)
        Dim fEx As Exception = Nothing
        Dim strIso As String

        Select Case iso
            Case IsolationLevel.ReadCommitted
                strIso = "read committed"
            Case IsolationLevel.ReadUncommitted
                strIso = "read uncommitted"
            Case IsolationLevel.Serializable
                strIso = "serializable"
            Case IsolationLevel.RepeatableRead
                strIso = "repeatable read"
            Case Else
                Throw New DbException("SE01081L_SQL_ISOLEVEL_UNKNOWN", New String() {iso.ToString})
        End Select

        Try
            SQLExecNQ("set transaction isolation level " & strIso, False, -1)
        Catch ex As Exception
            fEx = ex
        End Try

        If Not fEx Is Nothing Then Throw New DbException("SE01082E_SQL_ISOLEVEL_SWITCHFAILED", Nothing, fEx)
    End Sub

    Public Function WriteEvent(myEx As DbException) As Boolean
        ' Logs the exception's own type, event id and message info.
        Return WriteSystemLog(myEx.Type, CShort(myEx.EventId), myEx.MessageInfo)
    End Function

    Public Function WriteEvent(messageId As String, params As String()) As Object
        ' The resource string is split on "|": field 0 is the event id, field 1 the type byte and
        ' field 2 the text. For example, "5|2|text" logs event 5 with type 2.
        Dim val = Split(My.Resources.ResourceManager.GetString(messageId), "|")
        Dim message As String = val(2)

        Return WriteSystemLog(CByte(val(1)), CShort(val(0)), message)
    End Function

    Public Function WriteInfo(eventId As Short, message As String) As Boolean
        Return WriteSystemLog(ExceptionTypeEnum.Info, eventId, message)
    End Function

    ''' <summary>
    ''' Writes one SystemLog row through SQLRawInsert, with no reload and no time limit. Any failure
    ''' makes the method return False instead of throwing, so logging never raises an error.
    ''' </summary>
    Public Function WriteSystemLog(type As ExceptionTypeEnum, eventId As Short, message As String) As Boolean
        WriteSystemLog = True

        Try
            Dim columns = {"Type", "EventId", "UserId", "Message"}
            Dim data As Object() = {CType(type, Byte), eventId, _userId, message}

            SQLRawInsert("SystemLog", columns, data, Nothing, False, 0)
        Catch ex As Exception
            WriteSystemLog = False
        End Try
    End Function

    Public Function WriteWarning(eventId As Short, message As String) As Boolean
        Return WriteSystemLog(ExceptionTypeEnum.Warning, eventId, message)
    End Function

    ''' <summary>
    ''' Replaces {0}, {1} and so on with params in order, so "Row {0} of {1}" with {"3", "7"}
    ''' becomes "Row 3 of 7". A missing resource is logged as a Nothing message.
    ''' </summary>
    Public Function WriteWarning(eventId As Short, messageId As String, params As String()) As Boolean
        Dim message As String = My.Resources.ResourceManager.GetString(messageId)
        If Not message Is Nothing AndAlso Not params Is Nothing Then
            For i As Integer = 0 To params.Length - 1
                message = message.Replace("{" & i & "}", params(i))
            Next
        End If
        Return WriteSystemLog(ExceptionTypeEnum.Warning, eventId, message)
    End Function
#End Region

#Region "User"
    ''' <summary>
    ''' Set only through the public OpenConnection and CloneConnection, and written into every
    ''' SystemLog row.
    ''' </summary>
    Private _userId As Int16
#End Region

#Region "property"
    Public ReadOnly Property Connection() As SqlConnection
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return gcn
        End Get
    End Property

    Public ReadOnly Property Spid() As Integer
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return _spid
        End Get
    End Property

    ''' <summary>
    ''' The setter switches the database on the open connection through ChangeDatabase, and the
    ''' getter reads the connection's current database.
    ''' </summary>
    Public Property DBNameInUse() As String
        Get
            Return gcn.Database
        End Get
        Set(value As String)
            gcn.ChangeDatabase(value)
        End Set
    End Property

    ''' <summary>
    ''' Counts only TranBegin, TranCommit, TranCommitAll, TranRollback and TranGetTranCount calls,
    ''' not transaction statements inside query text.
    ''' </summary>
    Public ReadOnly Property TranCountEstimate() As Integer
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return _TranCountEstimate
        End Get
    End Property

    ''' <summary>
    ''' Reflects the local counter, not the server; call TranGetTranCount for the actual value.
    ''' </summary>
    Public ReadOnly Property IsInTransaction() As Boolean
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return (_TranCountEstimate > 0)
        End Get
    End Property
#End Region
End Class
End Namespace
