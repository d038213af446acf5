' Wraps one stored procedure call as a batch step. Each constructor takes one parameter form: full
' parameter definitions or bare parameter values. It records which form it took in a type flag.
' Exec uses that flag to pick the matching BatchHelper overload, stores the result on the base
' class and hands it to the shared batch state.
Imports DataConnector.DataConnector.Results

Namespace Batches.Commands
    Friend Class SessionBatchCmdStoredProcedure
        Inherits SessionBatchCmdBase
        Private _name As String
        Private _paramValues As ISqlParamValue()
        Private _params As ISqlParam()
        Private _mode As SqlStmtParamsModeEnum
        Private _timeout As Integer
        ''' <summary>
        ''' Set to 2 by the definitions constructor and 1 by the values constructor; Exec treats 1
        ''' as the values form and any other value as the definitions form.
        ''' </summary>
        Private _paramsType As Byte = 0

        Friend Sub New(ByVal name As String, ByVal [params] As ISqlParam(), mode As SqlStmtParamsModeEnum, timeout As Integer)
            MyBase.New(SqlSessionBatchStatementTypeEnum.StoredProcedure, timeout)
            _name = name
            _params = [params]
            _mode = mode
            _timeout = timeout
            '- params type
            _paramsType = 2
        End Sub

        Friend Sub New(ByVal name As String, ByVal paramValues As ISqlParamValue(), mode As SqlStmtParamsModeEnum, timeout As Integer)
            MyBase.New(SqlSessionBatchStatementTypeEnum.StoredProcedure, timeout)
            _name = name
            _paramValues = paramValues
            _mode = mode
            _timeout = timeout
            '- paramValue type
            _paramsType = 1
        End Sub

        Friend Overrides Sub Exec(ByVal sbc As BatchHelper, ByVal sbs As SessionBatchState)
            Dim result As StmtStoredProcedureResult
            If _paramsType = 1 Then
                result = sbc.ExecuteStoredProcedure(_name, _paramValues, _mode, _timeout, sbs)
            Else
                result = sbc.ExecuteStoredProcedure(_name, _params, _mode, _timeout, sbs)
            End If
            ' AddResult always makes this the state's last result. It puts it in the result cache
            ' only when Results.Count > 0, so a procedure that returns no result sets is kept only
            ' as the last result.
            MyBase.Result = result
            '- enrich context
            sbs.AddResult(result, (result.Results.Count > 0))
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Mode As SqlStmtParamsModeEnum
            Get
                Return _mode
            End Get
        End Property

    End Class
End Namespace
