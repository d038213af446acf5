' Holds an INSERT-free DELETE statement queued in a session batch. The constructor validates the
' table name and binds each batch-property key to a property of the batch state, reporting
' problems through fEx instead of throwing. Exec copies the current property values into the keys,
' runs BatchHelper.CommandDelete and adds the result to the batch state, so a key can use a value
' an earlier statement stored.
Namespace Batches.Commands
''' <summary>
''' <para lang="cs">Entita pro uložení informace o příkazu v databázové dávce pro DELETE</para>
''' <para lang="en">Entity for storing information about batch statement in session batch DELETE</para>
''' </summary>
Friend Class SessionBatchCmdDeleteCommand
    Inherits SessionBatchCmdBase

#Region "Private Fields"

    ''' <summary>
    ''' Table name
    ''' </summary>
    Private _table As String

    Private _column As String

    ''' <summary>
    ''' Keys that select the rows to delete
    ''' </summary>
    Private _keys() As SqlParam

    Private _defaultValue As Integer

    Private _useTablockX As Boolean

    ''' <summary>
    ''' Parallel to _keys by index: slot i holds the property bound to key i, or Nothing for a plain
    ''' key; _kmpExists is set once any slot is filled, letting Exec skip the copy loop.
    ''' </summary>
    Private _keysMaskProperty As BatchProperty()
    Private _kmpExists As Boolean

#End Region

#Region "Constructor"

    Friend Sub New(ByVal table As String,
                   ByVal keys As SqlParam(),
                   ByVal timeout As Integer, sbs As SessionBatchState,
                   ByRef fEx As Exception)
        MyBase.New(SqlSessionBatchStatementTypeEnum.StmtDelete, timeout)
        ' On a missing or empty table name nothing else is set up; the caller learns of it only
        ' through fEx.
        If table Is Nothing OrElse table = "" Then
            Dim args() As String = {Type.ToString(), "Table"}
            fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL",
                                               args)
        Else
            _table = table
            _keys = keys
            If keys Is Nothing Then
                ' A null key list becomes an empty array, so the delete helper always gets a
                ' non-null array.
                ReDim _keys(-1)
            Else
                Dim i As Integer = 0
                Dim k As SqlParam
                If _keys.Length > 0 Then
                    ReDim _keysMaskProperty(_keys.Length - 1)
                End If

                For Each k In _keys
                    If TypeOf k Is ISqlParamSBP Then
                        Dim prop As BatchProperty =
                            sbs(CType(k, ISqlParamSBP).PropertyName)
                        If prop Is Nothing Then
                            Dim args() As String = {k.Name}
                            fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND",
                                                               args)
                            ' Stops at the first key whose property name is not in the batch
                            ' state, leaving later keys unbound.
                            Exit Sub
                        Else
                            CType(k, ISqlParamSBP).Property = prop
                            _keysMaskProperty(i) = prop
                            _kmpExists = True
                        End If
                    End If
                    ' Advances for every key, bound or not, so mask slots match key positions:
                    ' keys {plain, SBP "Id"} give mask {Nothing, Id}.
                    i += 1
                Next
            End If
        End If
    End Sub

#End Region

    Friend Overrides Sub Exec(ByVal sbc As BatchHelper, sbs As SessionBatchState)
        'get values from properties
        If _kmpExists Then
            Dim i As Integer
            For i = 0 To _keysMaskProperty.Length - 1
                If _keysMaskProperty(i) IsNot Nothing Then
                    _keys(i).Value = _keysMaskProperty(i).Value
                End If
            Next
        End If

        Result = sbc.CommandDelete(_table, _keys, Me.Timeout, sbs)
        sbs.AddResult(Result, False)
    End Sub

End Class
End Namespace
