' Finds the first free integer value in a table column, optionally narrowed by key parameters, and
' writes it into a named batch property so later steps can read it. The constructor validates
' input and resolves batch properties once, reporting problems through the ByRef fEx instead of
' throwing. On each run, Exec copies the current values of bound properties into the key
' parameters and calls BatchHelper.TableFirstFreeValue. It then stores the scalar result in the
' target property.
Imports DataConnector.DataConnector.Results

Namespace Batches.Commands
    Friend Class SessionBatchCmdTableFirstFreeValue
        Inherits SessionBatchCmdBase
        Private _table As String
        Private _column As String
        Private _keys As SqlParam()
        Private _defaultValue As Integer
        Private _useTablockX As Boolean
        ''' <summary>
        ''' Target batch property that receives the computed value, resolved from the state at
        ''' construction.
        ''' </summary>
        Private _sbProp As BatchProperty
        Private _keysMaskProperty As BatchProperty()
        ''' <summary>
        ''' True when at least one key is bound to a batch property; Exec skips the copy loop when
        ''' it is False.
        ''' </summary>
        Private _kmpExists As Boolean

        ''' <summary>
        ''' Checks run in the order Table, Column, ToPropertyName, then the target property lookup.
        ''' The first failure sets fEx and leaves the remaining fields unset.
        ''' </summary>
        Friend Sub New(ByVal table As String, ByVal column As String, ByVal defaultValue As Integer, ByVal keys As SqlParam(), ByVal toPropertyName As String, ByVal useTablockX As Boolean, ByVal timeout As Integer, ByVal sbs As SessionBatchState, ByRef fEx As Exception)
            MyBase.New(SqlSessionBatchStatementTypeEnum.TableFirstFreeValue, timeout)
            If table Is Nothing OrElse table = "" Then
                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL", New String() {Me.Type.ToString, "Table"})
            ElseIf column Is Nothing OrElse column = "" Then
                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL", New String() {Me.Type.ToString, "Column"})
            ElseIf toPropertyName Is Nothing OrElse toPropertyName = "" Then
                fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL", New String() {Me.Type.ToString, "ToPropertyName"})
            Else
                '- get and validate sbs property
                _sbProp = sbs(toPropertyName)
                ' The state's indexer trims and lowercases the name and returns Nothing for a name
                ' not declared when the state was built, which lands here.
                If _sbProp Is Nothing Then
                    fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND", New String() {toPropertyName})
                Else
                    _table = table
                    _column = column
                    _keys = keys
                    _defaultValue = defaultValue
                    _useTablockX = useTablockX
                    '- if exists, looking for params mask properties and init their value
                    If _keys IsNot Nothing AndAlso _keys.Length > 0 Then
                        Dim i As Integer = 0
                        Dim sqlParam As SqlParam
                        ' _keysMaskProperty runs parallel to _keys. Slot i holds the batch property
                        ' bound to key i, or Nothing for a key with a fixed value.
                        If _keys.Length > 0 Then ReDim _keysMaskProperty(_keys.Length - 1)
                        For Each sqlParam In _keys
                            If TypeOf sqlParam Is ISqlParamSBP Then
                                Dim sbp As BatchProperty = sbs(DirectCast(sqlParam, ISqlParamSBP).PropertyName)
                                If sbp Is Nothing Then
                                    ' The error carries the parameter's Name rather than its
                                    ' PropertyName; the early Return leaves any later keys
                                    ' unbound.
                                    fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND", New String() {sqlParam.Name})
                                    Return
                                Else
                                    ' The property is attached to the parameter object and also
                                    ' recorded in the mask slot that Exec reads.
                                    DirectCast(sqlParam, ISqlParamSBP).Property = sbp
                                    _keysMaskProperty(i) = sbp
                                    _kmpExists = True
                                End If
                            End If
                            i += 1
                        Next
                    End If
                End If
            End If
        End Sub

        Friend Overrides Sub Exec(ByVal sbc As BatchHelper, ByVal sbs As SessionBatchState)
            '- update params
            If _kmpExists Then
                For i As Integer = 0 To _keysMaskProperty.Length - 1
                    If _keysMaskProperty(i) IsNot Nothing Then
                        ' Values are refreshed on every Exec, so a key bound to a property written
                        ' by an earlier step in the same batch uses that step's output. For
                        ' example, a property set to 7 earlier makes this key 7.
                        _keys(i).Value = _keysMaskProperty(i).Value
                    End If
                Next
            End If

            ' The result is cast to StmtReturnScalarValueResult to read its Value, then passed to
            ' AddResult with caching off, so it only becomes the state's last result.
            MyBase.Result = sbc.TableFirstFreeValue(_table, _column, _defaultValue, _keys, _useTablockX, Timeout, sbs)
            '- set new value
            _sbProp.Value = DirectCast(Result, StmtReturnScalarValueResult).Value
            '- enrich context
            sbs.AddResult(Result, False)
        End Sub

    End Class
End Namespace
