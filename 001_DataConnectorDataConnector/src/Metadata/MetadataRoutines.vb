' Loads and holds parameter metadata for the database's stored procedures and functions.
' RoutinesLoader queries INFORMATION_SCHEMA.ROUTINES joined to PARAMETERS. PrepareRoutines walks
' the ordered rows, starting a new routine object each time the type or name changes and adding
' one MetadataRoutineParam for each parameter row. Procedures and functions go into two separate
' dictionaries, both keyed by lowercased name. Each parameter keeps a prebuilt SqlParameter as a
' template, and GetParam copies it together with a value when a call is made.
Imports DataConnector.DataConnector.Results
Imports System.Data.SqlClient

Namespace Metadata

  ''' <summary>
  ''' Base for both routine kinds: keeps parameters keyed by lowercased name and counts the INOUT
  ''' ones as they are added; a second parameter with the same lowercased name makes Dictionary.Add
  ''' throw.
  ''' </summary>
  Friend MustInherit Class MetadataRoutine

    Private _type As MetadataRoutineTypeEnum
    Private _name As String
    Private _params As New Dictionary(Of String, MetadataRoutineParam)
    Private _outputParamsCount As Integer

    Friend Sub New(ByVal type As MetadataRoutineTypeEnum, ByVal name As String)
      _type = type
      _name = name
    End Sub

    Friend Overridable Sub AddParam(ByVal param As MetadataRoutineParam)
      _params.Add(param.Name.ToLower, param)
      If param.Mode = MetadataParamModeTypeEnum.INOUT Then _outputParamsCount += 1
    End Sub

    Public ReadOnly Property Type As MetadataRoutineTypeEnum
      Get
        Return _type
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return _name
      End Get
    End Property

    ''' <summary>
    ''' The argument is not lowercased here, so callers must pass the key in lowercase; a name that
    ''' is not found returns Nothing rather than throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As MetadataRoutineParam
      Get
        Dim param As MetadataRoutineParam = Nothing
        _params.TryGetValue(name, param)
        Return param
      End Get
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As MetadataRoutineParam
      Get
        Return _params(_params.Keys(index))
      End Get
    End Property

    Public ReadOnly Property ParametersCount As Integer
      Get
        Return _params.Count
      End Get
    End Property
    ''' <summary>
    ''' Counts only INOUT parameters; OUT-mode parameters are not included.
    ''' </summary>
    Public ReadOnly Property OutputParametersCount As Integer
      Get
        Return _outputParamsCount
      End Get
    End Property

  End Class

  Friend Class MetadataRoutineFunction
    Inherits MetadataRoutine

    Private _outputParam As MetadataRoutineParam

    Friend Sub New(ByVal name As String)
      MyBase.New(MetadataRoutineTypeEnum.SQLFUNCTION, name)
    End Sub

    ''' <summary>
    ''' Ordinal 0 is the function's return value: it is kept in OutputParam and stays out of the
    ''' parameter dictionary and the counts.
    ''' </summary>
    Friend Overrides Sub AddParam(ByVal param As MetadataRoutineParam)
      If param.Ordinal = 0 Then
        _outputParam = param
      Else
        MyBase.AddParam(param)
      End If
    End Sub

    Public ReadOnly Property OutputParam As MetadataRoutineParam
      Get
        Return _outputParam
      End Get
    End Property

  End Class

  Friend Class MetadataRoutineManager

    ''' <summary>
    ''' Expects rows ordered by routine type, specific name and ordinal, as RoutinesLoader's query
    ''' returns them; columns are read by position, from 0 = ROUTINE_TYPE to 8 = NUMERIC_SCALE, and
    ''' only the first result set is read.
    ''' </summary>
    Private Shared Sub PrepareRoutines(ByVal cpp As ConnectionPoolParams, ByVal stmtRoutines As Results.StmtResult, ByRef routinesSP As Dictionary(Of String, MetadataRoutineStoredProcedure), ByRef routinesFN As Dictionary(Of String, MetadataRoutineFunction))

      Dim routine As MetadataRoutine = Nothing
      routinesSP = New Dictionary(Of String, MetadataRoutineStoredProcedure)
      routinesFN = New Dictionary(Of String, MetadataRoutineFunction)

      Dim result As StmtResultData = stmtRoutines.Results(0)

      Dim name As String = ""
      Dim routType As String = ""

      ' A blank or missing info column name turns off info-parameter detection; otherwise the name
      ' is compared in lowercase.
      Dim infoColName As String = If(Not cpp.InfoColumnName Is Nothing AndAlso cpp.InfoColumnName.Trim <> "", cpp.InfoColumnName.ToLower, Nothing)

      For Each row In result.Data
        Dim isInfoParam As Boolean = False
        ' A change of type or name starts a new routine; later rows of the same routine fall
        ' through and add parameters to the current one.
        If routType <> row(0) OrElse name <> row(1) Then
          If row(0) = "PROCEDURE" Then
            routType = row(0) : name = row(1)
            routine = New MetadataRoutineStoredProcedure(name)
            routinesSP.Add(name.ToLower, routine)
          ElseIf row(0) = "FUNCTION" Then
            routType = row(0) : name = row(1)
            routine = New MetadataRoutineFunction(name)
            routinesFN.Add(name.ToLower, routine)
          Else
            ' Types other than PROCEDURE and FUNCTION are skipped; because routType and name are
            ' not updated, each later row of that routine is skipped the same way.
            Continue For
          End If
        End If

        Dim paramName As String = row(2).ToString
        Dim paramMode As String = row(4).ToString
        ' An info parameter must belong to a procedure, match the configured name ignoring case,
        ' and have INOUT mode.
        If routine.Type = MetadataRoutineTypeEnum.SQLPROCEDURE AndAlso
           Not infoColName Is Nothing AndAlso
           paramName.ToLower = infoColName AndAlso
           paramMode = "INOUT" Then
          isInfoParam = True
        End If

        ' The LEFT JOIN gives a routine without parameters a single row with a null ordinal; that
        ' routine is still registered but gets no parameter.
        If Not IsDBNull(row(3)) Then
          Dim maxLen As Nullable(Of Integer) = If(IsDBNull(row(6)), Nothing, row(6))

          ' Column 7 is NUMERIC_PRECISION and column 8 is NUMERIC_SCALE. They go to the precision
          ' and scale arguments in that order.
          Dim precision As Nullable(Of Byte) = If(IsDBNull(row(7)), Nothing, row(7))

          ' Scale is read as Integer and then narrowed to Byte; a null stays Nothing.
          Dim scaleValue As Nullable(Of Integer) = If(IsDBNull(row(8)), Nothing, row(8))
          Dim scale As Nullable(Of Byte) = If(scaleValue.HasValue, CType(scaleValue, Byte), Nothing)

          ' The mode text maps IN, INOUT and OUT to the matching enum value, and any other text
          ' maps to UNKNOWN.
          routine.AddParam(New MetadataRoutineParam(paramName, CType(row(3), Short), CType(IIf(paramMode = "IN", MetadataParamModeTypeEnum.IN, IIf(paramMode = "INOUT", MetadataParamModeTypeEnum.INOUT, IIf(paramMode = "OUT", MetadataParamModeTypeEnum.OUT, MetadataParamModeTypeEnum.UNKNOWN))), MetadataParamModeTypeEnum), row(5).ToString, maxLen, precision, scale, isInfoParam))
        End If

      Next

    End Sub

    Friend Shared Sub RoutinesLoader(ByVal cpp As ConnectionPoolParams, ByVal session As Session, ByRef routinesSP As Dictionary(Of String, MetadataRoutineStoredProcedure), ByRef routinesFN As Dictionary(Of String, MetadataRoutineFunction))

      ' The outputs are cleared first, so if the query throws, the caller's references stay
      ' Nothing rather than keeping earlier dictionaries.
      routinesSP = Nothing
      routinesFN = Nothing

      Dim stmtRoutines As Results.StmtResult = session.ExecuteSimpleStmt.CommandSelect(
        "SELECT R.ROUTINE_TYPE, R.ROUTINE_NAME, P.PARAMETER_NAME, P.ORDINAL_POSITION, P.PARAMETER_MODE, P.DATA_TYPE, P.CHARACTER_MAXIMUM_LENGTH, P.NUMERIC_PRECISION , P.NUMERIC_SCALE " &
        "FROM INFORMATION_SCHEMA.ROUTINES R LEFT JOIN INFORMATION_SCHEMA.PARAMETERS P ON P.SPECIFIC_NAME = R.SPECIFIC_NAME " &
        "ORDER BY R.ROUTINE_TYPE, R.SPECIFIC_NAME, P.ORDINAL_POSITION", SelectStrategy.SELECTONLY, TriState.UseDefault)
      PrepareRoutines(cpp, stmtRoutines, routinesSP, routinesFN)

    End Sub

  End Class

  Friend Class MetadataRoutineParam

    Private _name As String
    Private _ordinal As Short
    Private _mode As MetadataParamModeTypeEnum
    Private _dataType As String
    Private _maxLen As Nullable(Of Integer)
    Private _precision As Nullable(Of Byte)
    Private _scale As Nullable(Of Byte)
    Private _param As SqlParameter
    Private _isInfoParam As Boolean

    ''' <summary>
    ''' Maps each lowercased SqlDbType name to its value, e.g. "nvarchar" to SqlDbType.NVarChar, so
    ''' INFORMATION_SCHEMA type names can be looked up directly.
    ''' </summary>
    Private Shared sqlTypes As New Dictionary(Of String, SqlDbType)
    Shared Sub New()
      Dim name As String = ""
      For Each name In System.Enum.GetNames(GetType(SqlDbType))
        sqlTypes.Add(name.ToLower, CInt([Enum].Parse(GetType(SqlDbType), name)))
      Next
    End Sub

    Friend Sub New(ByVal name As String, ByVal ordinal As Short, ByVal mode As MetadataParamModeTypeEnum, ByVal dataType As String, ByVal maxLen As Nullable(Of Integer), ByVal precision As Nullable(Of Byte), ByVal scale As Nullable(Of Byte), ByVal isInfoParam As Boolean)
      MyBase.New
      _name = name : _ordinal = ordinal : _mode = mode : _dataType = dataType : _maxLen = maxLen : _precision = precision : _scale = scale : _isInfoParam = isInfoParam
      _param = New SqlParameter
      ' The mode is converted to ParameterDirection by its numeric value.
      _param.ParameterName = _name : _param.Direction = CType(mode, Data.ParameterDirection)
      If _precision.HasValue Then _param.Precision = CType(_precision, Byte)
      If _scale.HasValue Then _param.Scale = CType(_scale, Byte)
      If _maxLen.HasValue Then _param.Size = _maxLen
      ' The lookup key is dataType as given, with no lowercasing, so only a name equal to a
      ' lowercased SqlDbType name finds a match.
      If Not dataType Is Nothing AndAlso Not String.IsNullOrEmpty(dataType) Then sqlTypes.TryGetValue(dataType, _param.SqlDbType)
    End Sub

    ''' <summary>
    ''' Builds a new SqlParameter from the template on each call, since one SqlParameter can belong
    ''' to only one SqlParameterCollection; the template itself is never handed out.
    ''' </summary>
    Friend Function GetParam(ByVal value As Object) As SqlParameter
      Dim p As New SqlParameter With {
          .Direction = _param.Direction,
          .ParameterName = _param.ParameterName,
          .Precision = _param.Precision,
          .Scale = _param.Scale,
          .Size = _param.Size,
          .SqlDbType = _param.SqlDbType}

      p.Value = value

      Return p
    End Function

    Public ReadOnly Property Name As String
      Get
        Return _name
      End Get
    End Property
    Public ReadOnly Property Ordinal As Short
      Get
        Return _ordinal
      End Get
    End Property
    Public ReadOnly Property Mode As MetadataParamModeTypeEnum
      Get
        Return _mode
      End Get
    End Property
    Public ReadOnly Property DataType As String
      Get
        Return _dataType
      End Get
    End Property
    Public ReadOnly Property MaxLen As Nullable(Of Integer)
      Get
        Return _maxLen
      End Get
    End Property
    Public ReadOnly Property Precision As Nullable(Of Byte)
      Get
        Return _precision
      End Get
    End Property
    Public ReadOnly Property Scale As Nullable(Of Byte)
      Get
        Return _scale
      End Get
    End Property
    Public ReadOnly Property IsInfoParam As Boolean
      Get
        Return _isInfoParam
      End Get
    End Property

  End Class

  Friend Class MetadataRoutineStoredProcedure
    Inherits MetadataRoutine

    Private _containsInfoParameter As Boolean
    Private _infoParameterName As String

    Friend Sub New(ByVal name As String)
      MyBase.New(MetadataRoutineTypeEnum.SQLPROCEDURE, name)
    End Sub

    ''' <summary>
    ''' Records the info parameter's name before the usual registration; if more than one parameter
    ''' is flagged, the last one added wins.
    ''' </summary>
    Friend Overrides Sub AddParam(ByVal param As MetadataRoutineParam)
      If param.IsInfoParam Then
        _containsInfoParameter = True
        _infoParameterName = param.Name
      End If
      MyBase.AddParam(param)
    End Sub

    Public ReadOnly Property ContainsInfoParameter As Boolean
      Get
        Return _containsInfoParameter
      End Get
    End Property
    Public ReadOnly Property InfoParameterName As String
      Get
        Return _infoParameterName
      End Get
    End Property

  End Class

End Namespace
