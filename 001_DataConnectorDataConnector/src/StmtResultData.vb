' Buffers one result set: rows as object arrays in arrival order, a column count, and optional
' column descriptions built from a schema table. Data exposes the live row list, which SessionStmt
' reads, and GetDataTable copies everything into a new DataTable.
Imports System.Data.SqlClient

Public Class StmtResultData

#Region "Declarations"

    Private _rows As List(Of Object())
    Private _metadata As List(Of StmtResultColumn)
    Private _columnsCount As Integer

#End Region

#Region "Ctors"

    Friend Sub New(ByVal columns As Integer)
        _rows = New List(Of Object())
        _columnsCount = columns
    End Sub

    ''' <summary>
    ''' Each schema row must provide ColumnName, ColumnOrdinal, DataType, ColumnSize,
    ''' NumericPrecision, NumericScale and AllowDBNull. Without dtMetadata, Columns stays Nothing.
    ''' </summary>
    Friend Sub New(ByVal columns As Integer, ByVal dtMetadata As DataTable)
        Me.New(columns)
        If Not dtMetadata Is Nothing Then
            _metadata = New List(Of StmtResultColumn)
            For Each drs As DataRow In dtMetadata.Rows
                _metadata.Add(New StmtResultColumn(CType(drs("ColumnName"), String), CType(drs("ColumnOrdinal"), Integer), CType(drs("DataType"), Type), CType(drs("ColumnSize"), Integer), CType(drs("NumericPrecision"), Integer), CType(drs("NumericScale"), Integer), CType(drs("AllowDBNull"), Boolean)))
            Next
        End If
    End Sub

#End Region

#Region "Friend methods"

    ''' <summary>
    ''' Rows keep arrival order, and the caller's array itself is kept in the list.
    ''' </summary>
    Friend Sub AddRow(ByVal values() As Object)
        _rows.Add(values)
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' The columns come from the metadata in order, or without metadata are ColumnsCount
    ''' untyped columns with default names, and each row array is matched to them by position.
    ''' </summary>
    Public Function GetDataTable() As DataTable
        Dim dt As New DataTable

        Dim column As StmtResultColumn
        If _metadata Is Nothing Then
            For i As Integer = 1 To _columnsCount
                dt.Columns.Add(Nothing, GetType(Object))
            Next
        Else
            For Each column In _metadata
                Dim col As New DataColumn(column.Name, column.Type)
                dt.Columns.Add(col)
            Next
        End If

        Dim values() As Object
        For Each values In _rows
            ' Each array is loaded by position; an array longer than the column list makes
            ' Rows.Add throw.
            dt.Rows.Add(values)
        Next

        GetDataTable = dt
    End Function

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Returns the internal list, so changes made through it affect this result.
    ''' </summary>
    Public ReadOnly Property Data() As List(Of Object())
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property ColumnsCount() As Integer
        Get
            Return _columnsCount
        End Get
    End Property

    Public ReadOnly Property Columns() As List(Of StmtResultColumn)
        Get
            Return _metadata
        End Get
    End Property


#End Region

End Class
