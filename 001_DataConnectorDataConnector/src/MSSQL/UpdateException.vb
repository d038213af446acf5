' Describes a failed DataRow or DataTable operation: the inner exception, the row and table, the
' time and the kind of change. Constructors that take a row infer the operation from its RowState.
' All constructors funnel into Init, which also copies the SQL Server error number when the inner
' exception is an SqlException.
Namespace MSSQL
Public Class UpdateException
    Inherits System.Exception

    Private _ex As System.Exception
    Private _row As System.Data.DataRow
    Private _table As System.Data.DataTable
    Private _exid As Integer
    Private _datum As Date
    Private _optype As enumOpType

    Public Enum enumOpType
        Unknown = 0
        [Delete] = 1
        Update = 2
        Insert = 4
    End Enum

    Public Sub New(ByRef ex As Exception, row As System.Data.DataRow)
        Dim tb As System.Data.DataTable = Nothing
        Dim opt As enumOpType = GetOpType(row)
        ' The table comes from the row when one exists, and the time is taken as now.
        If Not row Is Nothing Then
            If Not row.Table Is Nothing Then
                tb = row.Table
            End If
        End If
        Me.Init(ex, row, tb, Now, opt)
    End Sub

    Public Sub New(ex As Exception, table As System.Data.DataTable, optype As enumOpType)
        ' No row is kept here; the caller states the operation.
        Me.Init(ex, Nothing, table, Now, optype)
    End Sub

    Public Sub New(ex As Exception, row As System.Data.DataRow, table As System.Data.DataTable, datum As DateTime)
        ' The caller supplies the time, but the operation is still inferred from the row.
        Dim opType As enumOpType = GetOpType(row)
        Me.Init(ex, row, table, datum, opType)
    End Sub

    Public Sub New(ex As Exception, row As System.Data.DataRow, table As System.Data.DataTable, datum As DateTime, opType As enumOpType)
        Me.Init(ex, row, table, datum, opType)
    End Sub

    <DebuggerStepThrough()>
    Private Function GetOpType(ByVal row As System.Data.DataRow) As enumOpType
        If Not row Is Nothing Then
            Select Case row.RowState
                Case DataRowState.Added
                    Return enumOpType.Insert
                Case DataRowState.Deleted
                    Return enumOpType.Delete
                Case DataRowState.Modified
                    Return enumOpType.Update
            End Select
        End If
        ' A null row, or one that is Unchanged or Detached, yields Unknown.
        Return enumOpType.Unknown
    End Function

    Private Sub Init(ex As Exception, row As System.Data.DataRow, table As System.Data.DataTable, datum As DateTime, opType As enumOpType)
        _ex = ex
        _row = row
        _table = table
        _datum = datum
        ' ExceptionID stays -1 unless the inner exception's exact type is SqlException, so an
        ' exception that merely wraps an SqlException still gives -1.
        _exid = -1
        _optype = opType
        If Not _ex Is Nothing AndAlso ex.GetType Is GetType(System.Data.SqlClient.SqlException) Then
            _exid = DirectCast(ex, System.Data.SqlClient.SqlException).Number
        End If
    End Sub


    Public ReadOnly Property [Exception]() As System.Exception
        Get
            Return _ex
        End Get
    End Property

    Public ReadOnly Property ExceptionID() As Integer
        Get
            Return _exid
        End Get
    End Property

    Public ReadOnly Property Row() As System.Data.DataRow
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property Table() As System.Data.DataTable
        Get
            Return _table
        End Get
    End Property

    Public ReadOnly Property ErrDate() As DateTime
        Get
            Return _datum
        End Get
    End Property

    Public ReadOnly Property OpType() As enumOpType
        Get
            Return _optype
        End Get
    End Property


End Class
End Namespace
