' Builds a batch step that runs an update against one table, passing value parameters and key
' parameters to BatchHelper.CommandUpdate. Either list may hold parameters bound to batch
' properties. The constructor resolves these once into parallel mask arrays, and Exec copies the
' properties' current values into the parameters before each run. Validation failures go to the
' ByRef fEx instead of being thrown. The step's result becomes the state's last result but is not
' cached.
Imports DataConnector.DataConnector.Results

Namespace Batches.Commands
    Friend Class SessionBatchCmdUpdateCommand
        Inherits SessionBatchCmdBase
        Private _table As String
        Private _column As String
        Private _keys As SqlParam()
        Private _defaultValue As Integer
        Private _useTablockX As Boolean
        Private _toPropertyName As String
        Private _params As SqlParam()
        ''' <summary>
        ''' Parallel to _params: slot i holds the batch property bound to parameter i, or Nothing
        ''' for a fixed value.
        ''' </summary>
        Private _paramsMaskProperty As BatchProperty()
        Private _keysMaskProperty As BatchProperty()
        ''' <summary>
        ''' Each flag is set once any slot of its mask array is filled; Exec skips the matching copy
        ''' loop when it is False.
        ''' </summary>
        Private _pmpExists As Boolean, _kmpExists As Boolean

        ''' <summary>
        ''' Table must be non-empty and params must have at least one entry. Keys may be Nothing,
        ''' which is turned into an empty array so CommandUpdate always receives an array.
        ''' </summary>
        Friend Sub New(ByVal table As String, ByVal [params] As SqlParam(), ByVal keys As SqlParam(), ByVal timeout As Integer, ByVal sbs As SessionBatchState, ByRef fEx As Exception)
            MyBase.New(SqlSessionBatchStatementTypeEnum.StmtUpdate, timeout)
            If table Is Nothing OrElse table = "" Then
                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL", New String() {Me.Type.ToString, "Table"})
            ElseIf [params] Is Nothing OrElse [params].Length < 1 Then
                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL", New String() {Me.Type.ToString, "Params"})
            Else
                _table = table
                '- if exists, looking for params mask properties and init their value
                _params = [params]
                _keys = keys
                If _params Is Nothing Then
                    ReDim _params(-1)
                Else
                    Dim i As Integer = 0
                    Dim sqlParam As SqlParam
                    If _params.Length > 0 Then ReDim _paramsMaskProperty(_params.Length - 1)
                    For Each sqlParam In _params
                        If TypeOf sqlParam Is ISqlParamSBP Then
                            Dim sbp As BatchProperty = sbs(DirectCast(sqlParam, ISqlParamSBP).PropertyName)
                            If sbp Is Nothing Then
                                ' Returning here leaves later parameters and every key unresolved,
                                ' and _keys holds the raw keys argument without the
                                ' Nothing-to-empty step.
                                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND", New String() {sqlParam.Name})
                                Return
                            Else
                                DirectCast(sqlParam, ISqlParamSBP).Property = sbp
                                _paramsMaskProperty(i) = sbp
                                _pmpExists = True
                            End If
                        End If
                        i += 1
                    Next
                End If
                If _keys Is Nothing Then
                    ReDim _keys(-1)
                Else
                    Dim i As Integer = 0
                    Dim sqlParam As SqlParam
                    ' For an empty keys array no mask array is created, but _kmpExists stays
                    ' False, so Exec never reads _keysMaskProperty.
                    If _keys.Length > 0 Then ReDim _keysMaskProperty(_keys.Length - 1)
                    For Each sqlParam In _keys
                        If TypeOf sqlParam Is ISqlParamSBP Then
                            Dim sbp As BatchProperty = sbs(DirectCast(sqlParam, ISqlParamSBP).PropertyName)
                            If sbp Is Nothing Then
                                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND", New String() {sqlParam.Name})
                                Return
                            Else
                                DirectCast(sqlParam, ISqlParamSBP).Property = sbp
                                _keysMaskProperty(i) = sbp
                                _kmpExists = True
                            End If
                        End If
                        i += 1
                    Next
                End If
            End If
        End Sub

        Friend Overrides Sub Exec(ByVal sbc As BatchHelper, ByVal sbs As SessionBatchState)
            '- update params
            If _pmpExists Then
                For i As Integer = 0 To _paramsMaskProperty.Length - 1
                    If _paramsMaskProperty(i) IsNot Nothing Then
                        ' For example, if parameter 2 is bound to a property an earlier step set
                        ' to 15, _params(2).Value becomes 15 just before the update.
                        _params(i).Value = _paramsMaskProperty(i).Value
                    End If
                Next
            End If

            If _kmpExists Then
                For i As Integer = 0 To _keysMaskProperty.Length - 1
                    If _keysMaskProperty(i) IsNot Nothing Then
                        _keys(i).Value = _keysMaskProperty(i).Value
                    End If
                Next
            End If

            ' Timeout comes from the base class, which received it through MyBase.New in the
            ' constructor.
            MyBase.Result = sbc.CommandUpdate(_table, _params, _keys, MyBase.Timeout, sbs)
            '- enrich context
            sbs.AddResult(MyBase.Result, False)
        End Sub

    End Class
End Namespace
