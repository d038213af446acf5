Namespace Results
    ''' <summary>
    ''' Outcome of one statement: its state, severity, error, result sets and server messages.
    ''' </summary>
    Public Class StmtResult

        Public Enum SeverityEnum As Integer
            Success = 0
        End Enum

        Private _state As SqlStmtStateEnum = SqlStmtStateEnum.Pending
        Private _severity As Integer
        Private _exception As Exception
        Private _results As New List(Of StmtResultData)
        Private _activeResult As StmtResultData
        Private _events As New List(Of StmtEvent)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keeps the error; a statement error also gives its state and severity.
        ''' </summary>
        Friend Sub SetException(ByVal ex As Exception)
            _exception = ex
            If TypeOf ex Is SqlExecuteStmtException Then
                With DirectCast(ex, SqlExecuteStmtException)
                    _state = .State
                    _severity = .Severity
                End With
            End If
        End Sub

        ''' <summary>
        ''' Starts a new result set, which becomes the active one.
        ''' </summary>
        Friend Sub CreateResultData(ByVal fieldCount As Integer, ByVal schema As DataTable)
            _activeResult = New StmtResultData(fieldCount, schema)
            _results.Add(_activeResult)
        End Sub

        Friend Sub AddDataToActiveResult(ByVal values() As Object)
            _activeResult.AddRow(values)
        End Sub

        Friend Sub AddEvent(ByVal ev As StmtEvent)
            _events.Add(ev)
        End Sub

        Public Property State As SqlStmtStateEnum
            Get
                Return _state
            End Get
            Set(ByVal value As SqlStmtStateEnum)
                _state = value
            End Set
        End Property

        Public Property Severity As Integer
            Get
                Return _severity
            End Get
            Set(ByVal value As Integer)
                _severity = value
            End Set
        End Property

        Public ReadOnly Property Exception As Exception
            Get
                Return _exception
            End Get
        End Property

        Public ReadOnly Property Results As List(Of StmtResultData)
            Get
                Return _results
            End Get
        End Property

        Public ReadOnly Property ActiveResult As StmtResultData
            Get
                Return _activeResult
            End Get
        End Property

        Public ReadOnly Property Events As List(Of StmtEvent)
            Get
                Return _events
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Result of a command (select, insert, update, delete, non-query).
    ''' </summary>
    Public Class StmtCommandResult
        Inherits StmtResult
    End Class

    ''' <summary>
    ''' Command result that also carries one scalar value, such as an inserted identity.
    ''' </summary>
    Public Class StmtReturnScalarValueResult
        Inherits StmtCommandResult

        Public Property Value As Object
    End Class

    ''' <summary>
    ''' Result of a stored procedure: its info text and the parameters returned to the caller.
    ''' </summary>
    Public Class StmtStoredProcedureResult
        Inherits StmtResult

        Public Property Info As String
        Public Property ReturnedParams As IList(Of ISqlParam)
    End Class

    ''' <summary>
    ''' Result of a batch step that sets a batch property.
    ''' </summary>
    Public Class StmtGlobalPropertyResult
        Inherits StmtResult

        Private _name As String

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Outcome of a connect: the new session, or the error.
    ''' </summary>
    Public Class ConnectResult
        Public Property State As SqlConnectStateEnum
        Public Property Exception As Exception
        Public Property Session As Session
    End Class
End Namespace
