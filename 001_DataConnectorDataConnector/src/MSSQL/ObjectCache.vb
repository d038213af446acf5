' Looks up SQL Server object metadata from the sysobjects and syscolumns catalog views and keeps
' it in a process-wide cache keyed by object name. GetObjectInfo parses the name and returns a
' cached entry when one exists. Otherwise it calls ReadObjectInfo for the object's name and type,
' then ReadObjectAllColInfo for its columns or parameters in colorder. GetStoredProcedurePrepares
' builds on GetObjectInfo to turn a stored procedure's parameter list and the caller's values into
' an SqlParameter array whose first slot is the return value. Each read wraps its failures in a
' DbException that carries a message key and the names involved.
Namespace MSSQL
Public Class ObjectCache
    ''' <summary>
    ''' This list is shared by all callers and connections, and entries are only ever added, so
    ''' schema changes made after a first lookup are not picked up.
    ''' </summary>
    Private Shared lst As SortedList(Of String, SQLObjectInfo) = New SortedList(Of String, SQLObjectInfo)
    Public Class SQLColumnInfo
        Public Name As String
        Public XType As Byte
        Public XUserType As Short
        Public Order As Short
        Public Prec As Short
        Public Scale As Integer
        Public IsComputed As Boolean
        Public IsOutParam As Boolean
        Public IsNullable As Boolean
        Public IsIdentity As Boolean
        Public NETTypeCode As Integer
        Public NETTypeName As String
        Public ParamQry As String
        ''' <summary>
        ''' A value of -1 means no size is set on the parameter; only char, nchar, varchar and
        ''' nvarchar columns get a size, which is copied from prec.
        ''' </summary>
        Public Size As Int32 = -1
    End Class

    Public Class SQLObjectInfo
        Public Name As String
        Public XType As String
        Public ColInfo As List(Of SQLColumnInfo)
        Public ExistOutputParam As Boolean
    End Class

    Public Class SQLSPPrepares
        Public Params As SqlClient.SqlParameter()
        Public SPName As String
        Public ExistOutputParam As Boolean
    End Class

    Public Shared Function GetObjectInfo(objName As String, gcn As SqlClient.SqlConnection) As SQLObjectInfo
        If objName Is Nothing Then Throw New DbException("SE01151L_SQL_OC_OI_NAME_NULL")
        ' Names are lowercased and trimmed, and the cache key drops the catalog and any schema.
        ' For "Db.dbo.[MyProc]" the parts are db, dbo and [myproc], so the catalog is db, the key
        ' is myproc and the queries use the prefix db..; a one- or two-part name queries the
        ' current database.
        objName = objName.Trim().ToLower()
        Dim catalog As String
        Dim name As String
        Dim ex As Exception = Nothing
        Dim parts As String() = Split(objName, ".")
        If parts.Length < 3 Then
            catalog = ""
            name = parts(UBound(parts))
        Else
            catalog = parts(0)
            name = parts(UBound(parts))
        End If

        Dim tname As String = name.Replace("[", "").Replace("]", "")
        ' Any earlier lookup of the same bare name returns its entry here, whatever catalog or
        ' connection is passed now.
        If lst.ContainsKey(tname) Then
            Return lst(tname)
        End If

        Dim stCatalog As String = If(catalog = "", "", catalog + "..")
        Dim o As SQLObjectInfo = Nothing
        Try
            o = ReadObjectInfo(stCatalog, tname, gcn)
            o.ColInfo = ReadObjectAllColInfo(stCatalog, tname, gcn, o.ExistOutputParam)
        Catch exp As Exception
            ex = exp
        End Try
        ' Failures from either read are rewrapped with the full name, so only complete entries
        ' reach the cache.
        If Not ex Is Nothing Then
            Throw New DbException("SE01152E_SQL_OC_OI_PREPARE_FAILED", {objName}, ex)
        End If
        lst.Add(tname, o)
        Return o
    End Function

    Public Shared Function GetStoredProcedurePrepares(spName As String, gcn As SqlClient.SqlConnection, params() As Object) As Object
        Dim obj As SQLObjectInfo = GetObjectInfo(spName, gcn)
        ' Only objects whose sysobjects xtype is P are accepted.
        If obj.XType <> "P" Then Throw New DbException("SE01181L_SQL_OC_SP_INVALIDTYPE", {spName})
        Dim prep As SQLSPPrepares = New SQLSPPrepares
        Dim ex As Exception = Nothing
        Dim paramcount As Integer = obj.ColInfo.Count
        Dim givenCount As Integer = If(params Is Nothing, 0, params.Length)
        ' Caller values must match the parameter count exactly and are bound by position, so
        ' params(i) goes to the i-th parameter in colorder; a Nothing array counts as zero values.
        If paramcount <> givenCount Then Throw New DbException("SE01182L_SQL_OC_SP_COUNT_DIFF", {spName, CStr(paramcount), CStr(givenCount)})
        ' The array has one extra slot: index 0 holds the return value and the parameters fill 1
        ' to paramcount, so three parameters give an array of four.
        ReDim prep.Params(0 To paramcount)

        Dim par As SqlClient.SqlParameter = New SqlClient.SqlParameter("@severity", SqlDbType.Int)
        par.Direction = ParameterDirection.ReturnValue
        prep.Params(0) = par
        Try
            For i As Integer = 0 To obj.ColInfo.Count - 1
                Dim col As SQLColumnInfo = obj.ColInfo(i)
                par = New SqlClient.SqlParameter(col.Name, CType(col.NETTypeCode, SqlDbType))
                ' Size takes precedence over precision, so decimal precision and scale are set
                ' only for columns that have no size.
                If col.Size <> -1 Then
                    par.Size = col.Size
                ElseIf col.XType = Types.SQLXTypeEnum.decimal Then
                    par.Precision = col.Prec
                    par.Scale = col.Scale
                End If
                ' Output parameters are sent as InputOutput so that the passed value still goes
                ' in.
                If col.IsOutParam Then par.Direction = ParameterDirection.InputOutput
                ' Nothing becomes DBNull.Value so that the parameter is sent as SQL NULL.
                par.Value = If(params(i) Is Nothing, DBNull.Value, params(i))
                prep.Params(1 + i) = par
            Next
        Catch exp As Exception
            ex = exp
        End Try
        If Not ex Is Nothing Then
            Throw New DbException("SE01184E_SQL_OC_SP_PREPARE_FAILED", {spName}, ex)
        End If
        prep.SPName = obj.Name
        prep.ExistOutputParam = obj.ExistOutputParam
        Return prep
    End Function

    Public Shared Function ReadObjectAllColInfo(catalog As String, objName As String, gcn As SqlClient.SqlConnection, ByRef existOutputParam As Boolean) As List(Of SQLColumnInfo)
        ' The catalog prefix is concatenated into the SQL text, while the object name is a bound
        ' parameter. Ordering by colorder keeps the list in declaration order, which
        ' GetStoredProcedurePrepares relies on.
        Dim stQryCI As String = "select sc.name, sc.xtype, sc.xusertype, sc.colorder, sc.prec, sc.scale, sc.iscomputed, sc.isoutparam, sc.isnullable, sc.status from " + catalog + "[syscolumns] sc join " + catalog + "[sysobjects] so on so.id = sc.id where so.name = @name order by colorder"
        Dim ada As SqlClient.SqlDataAdapter = Nothing
        Dim rdr As SqlClient.SqlDataReader = Nothing
        Dim lst As List(Of SQLColumnInfo) = New List(Of SQLColumnInfo)
        Dim ex As Exception = Nothing
        Dim lastType As String = Nothing
        ' The flag is reset before reading so that the ByRef value reflects only this object.
        existOutputParam = False

        Try
            ada = New SqlClient.SqlDataAdapter(stQryCI, gcn)
            ada.SelectCommand.Parameters.AddWithValue("@name", If(objName, ""))
            rdr = ada.SelectCommand.ExecuteReader(CommandBehavior.SingleResult)
        Catch exp As Exception
            ex = exp
        End Try
        If Not ex Is Nothing Then
            ' The reader never opened on this path, so only the adapter needs disposing.
            If Not ada Is Nothing Then ada.Dispose()
            Throw New DbException("SE01101E_SQL_OC_ROACI_DA", {catalog, objName}, ex)
        End If

        Try
            While rdr.Read()
                lastType = Nothing
                Dim ci As New SQLColumnInfo()
                ci.Name = rdr.GetString(0)
                ci.XType = rdr.GetByte(1)
                ci.XUserType = rdr.GetInt16(2)
                ci.Order = rdr.GetInt16(3)
                Dim value As Object = rdr.GetValue(4)
                ' prec and scale may be NULL, in which case they stay 0.
                If Not IsDBNull(value) Then ci.Prec = CShort(value)
                value = rdr.GetValue(5)
                If Not IsDBNull(value) Then ci.Scale = CInt(value)
                ci.IsComputed = (rdr.GetInt32(6) <> 0)
                ci.IsOutParam = (rdr.GetInt32(7) <> 0)
                ci.IsNullable = (rdr.GetInt32(8) <> 0)
                ' Bit 0x80 of the status byte marks the column as an identity column.
                If (rdr.GetByte(9) And &H80) > 0 Then ci.IsIdentity = True
                ci.NETTypeCode = Types.GetNETTypeCodeBySQLXTypeCode(ci.XType)
                ci.NETTypeName = Types.SQLTypeNames(ci.NETTypeCode)
                If ci.IsOutParam Then existOutputParam = True
                Select Case ci.XType
                    Case Types.SQLXTypeEnum.char,
                        Types.SQLXTypeEnum.nchar,
                        Types.SQLXTypeEnum.varchar,
                        Types.SQLXTypeEnum.nvarchar
                        ' For these character types prec holds the length, which becomes the
                        ' parameter size.
                        ci.Size = ci.Prec
                End Select
                lst.Add(ci)
            End While
        Catch exp As Exception
            ex = exp
        Finally
            rdr.Close()
        End Try

        If Not ex Is Nothing Then
            ada.Dispose()
            Throw New DbException("SE01102E_SQL_OC_ROACI_READ_FAILED", {catalog, objName, lastType}, ex)
        End If

        ada.Dispose()
        ada = Nothing
        Return lst
    End Function


    Private Shared Function ReadObjectInfo(catalog As String, objName As String, gcn As SqlClient.SqlConnection) As SQLObjectInfo
        Dim stQryOI As String = "select so.name, so.xtype from " + catalog + "[sysobjects] so where so.name = @name"
        Dim ada As SqlClient.SqlDataAdapter = Nothing
        Dim rdr As SqlClient.SqlDataReader = Nothing
        Dim rv As SQLObjectInfo = Nothing
        Dim ex As Exception = Nothing

        Try
            ada = New SqlClient.SqlDataAdapter(stQryOI, gcn)
            ada.SelectCommand.Parameters.AddWithValue("@name", If(objName, ""))
            rdr = ada.SelectCommand.ExecuteReader(CommandBehavior.SingleResult)
        Catch exp As Exception
            ex = exp
        End Try
        If Not ex Is Nothing Then
            Throw New DbException("SE01110E_SQL_OC_ROI_DA", {catalog, objName}, ex)
        End If

        Try
            While rdr.Read()
                ' A second matching row throws inside the loop, and the catch below records it, so
                ' the caller sees it wrapped as a read failure.
                If Not rv Is Nothing Then Throw New DbException("SE01114L_SQL_OC_ROI_MULTIRESULT", {catalog, objName})
                rv = New SQLObjectInfo
                rv.Name = rdr.GetString(0)
                rv.XType = rdr.GetString(1).Trim()
            End While
        Catch exp As Exception
            ex = exp
        Finally
            rdr.Close()
        End Try

        ada.Dispose()
        ada = Nothing

        If Not ex Is Nothing Then
            Throw New DbException("SE01112E_SQL_OC_ROI_READ_FAILED", {catalog, objName}, ex)
        End If
        If Not rv Is Nothing Then Return rv
        Throw New DbException("SE01113E_SQL_OC_ROI_INFO_NULL", {catalog, objName})
    End Function

End Class

End Namespace
