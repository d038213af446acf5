' Holds the mutable state shared by the steps of one session batch. This covers named batch
' properties that steps read and write, collected statement results and the last result. It also
' covers the transaction phase, connection state, reconnect count, overall state and any
' exception. Properties are declared once at construction and found by trimmed, lowercased name.
' Commands resolve properties here while being built and call AddResult after each Exec.
' ResetStates brings the run state back to pending, open and empty, keeping the declared
' properties.
Imports DataConnector.DataConnector.Results

Namespace Batches
    Public NotInheritable Class SessionBatchState
        '*
        '*  ConnectionKeeper members
        '*
        Private _executeInTransaction As Boolean
        Private _transactionState As SqlTransactionHandlingEnum
        Private _abortBatch As Boolean

        Friend Sub New(ByVal executeInTransaction As Boolean)
            Me.New(executeInTransaction, Nothing)
        End Sub

        Friend Sub New(ByVal executeInTransaction As Boolean, properties As String())
            _executeInTransaction = executeInTransaction
            ' In-transaction batches start in TransactionWillBegin, others in NoTransaction;
            ' ResetStates applies the same rule.
            _transactionState = If(_executeInTransaction, SqlTransactionHandlingEnum.TransactionWillBegin, SqlTransactionHandlingEnum.NoTransaction)
            If properties IsNot Nothing AndAlso properties.Length > 0 Then
                Dim prop As BatchProperty, propertyName As String
                For Each propertyName In properties
                    prop = New BatchProperty(propertyName)
                    ' Keys are trimmed and lowercased to match the indexer's lookup. Two names
                    ' that differ only in case or surrounding spaces collide, and Dictionary.Add
                    ' throws on the second one.
                    _properties.Add(propertyName.Trim.ToLower, prop)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Every result becomes LastResult; only those with addToResultCache True are appended to
        ''' StmtResults, in execution order.
        ''' </summary>
        Friend Sub AddResult(ByVal stmtResult As StmtResult, addToResultCache As Boolean)
            If addToResultCache Then
                _stmtResults.Add(stmtResult)
            End If
            _lastResult = stmtResult
        End Sub
        ''' <summary>
        ''' Clears results, errors and the abort flag, and calls ResetProperty on each declared
        ''' property while keeping the set itself. ReconnectsCount and BatchPrepareException are
        ''' left as they are.
        ''' </summary>
        Friend Sub ResetStates()
            _stateException = Nothing
            _state = SqlStmtStateEnum.Pending
            _lastResult = Nothing
            _stmtResults.Clear()
            _abortBatch = False
            _connectionState = ConnectionState.Open
            _transactionState = If(Not _executeInTransaction, SqlTransactionHandlingEnum.NoTransaction, SqlTransactionHandlingEnum.TransactionWillBegin)
            If _properties IsNot Nothing AndAlso _properties.Count > 0 Then
                For Each item In _properties
                    item.Value.ResetProperty()
                Next
            End If
        End Sub
        Public ReadOnly Property ExecuteInTransaction As Boolean
            Get
                Return _executeInTransaction
            End Get
        End Property
        Public Property TransactionState As SqlTransactionHandlingEnum
            Get
                Return _transactionState
            End Get
            Set(ByVal value As SqlTransactionHandlingEnum)
                _transactionState = value
            End Set
        End Property
        Friend Property AbortBatch As Boolean
            Get
                Return _abortBatch
            End Get
            Set(ByVal value As Boolean)
                _abortBatch = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for a Nothing or undeclared name instead of throwing; for example "
        ''' MyProp " and "myprop" find the same entry.
        ''' </summary>
        Default Friend ReadOnly Property [Property](ByVal name As String) As BatchProperty
            Get
                If name Is Nothing Then Return Nothing
                Dim propertyName As String = name.Trim.ToLower
                Return If(_properties.ContainsKey(propertyName), _properties(propertyName), Nothing)
            End Get
        End Property

        Default Friend ReadOnly Property [Property](ByVal index As Integer) As BatchProperty
            Get
                Return _properties.Values(index)
            End Get
        End Property

        Private _properties As New Dictionary(Of String, BatchProperty)

        '*
        '*  Runner members
        '*
        Private _stmtResults As New List(Of StmtResult)
        ''' <summary>
        ''' Returns the live list itself, so callers see later additions and the Clear done by
        ''' ResetStates.
        ''' </summary>
        Public ReadOnly Property StmtResults As List(Of StmtResult)
            Get
                Return _stmtResults
            End Get
        End Property

        Private _lastResult As StmtResult
        Public ReadOnly Property LastResult As StmtResult
            Get
                Return _lastResult
            End Get
        End Property

        Private _batchPrepareException As SqlBatchPrepareException
        Public Property BatchPrepareException As SqlBatchPrepareException
            Get
                Return _batchPrepareException
            End Get
            Set(ByVal value As SqlBatchPrepareException)
                _batchPrepareException = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Open and is set back to Open by ResetStates.
        ''' </summary>
        Private _connectionState As ConnectionState = ConnectionState.Open
        Friend Property ConnectionState As ConnectionState
            Get
                Return _connectionState
            End Get
            Set(ByVal value As ConnectionState)
                _connectionState = value
            End Set
        End Property

        Private _reconnectsCount As Integer
        Friend Property ReconnectsCount As Integer
            Get
                Return _reconnectsCount
            End Get
            Set(ByVal value As Integer)
                _reconnectsCount = value
            End Set
        End Property


        Private _state As SqlStmtStateEnum = SqlStmtStateEnum.Pending
        Public Property State As SqlStmtStateEnum
            Get
                Return _state
            End Get
            Set(ByVal value As SqlStmtStateEnum)
                _state = value
            End Set
        End Property

        Private _stateException As Exception
        Public Property StateException As Exception
            Get
                Return _stateException
            End Get
            Set(ByVal value As Exception)
                _stateException = value
            End Set
        End Property

    End Class
End Namespace
