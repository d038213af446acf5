' Holds an INSERT statement queued in a session batch. The constructor validates the table name
' and binds every batch-property parameter to a property of the batch state, reporting failures
' through fEx rather than throwing, so the batch can record the error. Exec copies the properties'
' current values into the parameters just before calling BatchHelper.CommandInsert, which lets a
' parameter take a value set by an earlier statement in the same batch.
Namespace Batches.Commands
''' <summary>
''' <para lang="cs">Entita pro uložení informace o příkazu v databázové dávce pro Insert</para>
''' <para lang="en">Entity for storing information about batch statement in session batch Insert</para>
''' </summary>
Friend Class SessionBatchCmdInsertCommand
    Inherits SessionBatchCmdBase

#Region "Private Fields"

    ''' <summary>
    ''' Table name
    ''' </summary>
    Private _table As String

    Private _column As String

    Private _defaultValue As Integer

    Private _useTablockX As Boolean

    Private _toPropertyName As String

#End Region

#Region "Constructor"

    Friend Sub New(ByVal table As String,
                   ByVal params As SqlParam(),
                   ByVal timeout As Integer, sbs As SessionBatchState,
                   ByRef fEx As Exception)
        MyBase.New(SqlSessionBatchStatementTypeEnum.StmtInsert, timeout)
        ' Without a table name the statement is left unprepared and only fEx reports it.
        If table Is Nothing OrElse table = "" Then
            Dim args() As String = {Type.ToString(), "Table"}
            fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL",
                                               args)
        Else
            _table = table
            _params = params
            If _params Is Nothing Then
                ' A null parameter list becomes an empty array so the insert helper never receives
                ' Nothing.
                ReDim _params(-1)
            Else
                Dim i As Integer = 0
                Dim p As SqlParam
                If params.Length > 0 Then
                    ReDim _paramsMaskProperty(params.Length - 1)
                End If

                For Each p In _params
                    If TypeOf p Is ISqlParamSBP Then
                        Dim prop As BatchProperty =
                            sbs(CType(p, ISqlParamSBP).PropertyName)
                        If prop Is Nothing Then
                            Dim args() As String = {p.Name}
                            fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPARE_PROPERTYNOTFOUND",
                                                               args)
                            ' The first unknown property name aborts binding; parameters after it
                            ' stay unbound.
                            Exit Sub
                        Else
                            CType(p, ISqlParamSBP).Property = prop
                            _paramsMaskProperty(i) = prop
                            _pmpExists = True
                        End If
                    End If
                    ' Counts every parameter, bound or not, so index i in _paramsMaskProperty
                    ' matches index i in _params: params {plain, SBP "Total"} give mask {Nothing,
                    ' Total}.
                    i += 1
                Next
            End If
        End If
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Command parameters
    ''' </summary>
    Private _params As SqlParam()

    ''' <summary>
    ''' Parallel to _params; a slot is Nothing for a plain parameter, and _pmpExists becomes True
    ''' once any slot is filled.
    ''' </summary>
    Private _paramsMaskProperty As BatchProperty()
    Private _pmpExists As Boolean

#End Region

    Friend Overrides Sub Exec(ByVal sbc As BatchHelper, sbs As SessionBatchState)

        'get values from properties
        If _pmpExists Then
            Dim i As Integer
            For i = 0 To _paramsMaskProperty.Length - 1
                If _paramsMaskProperty(i) IsNot Nothing Then
                    _params(i).Value = _paramsMaskProperty(i).Value
                End If
            Next
        End If

        ' Values are copied above at run time, not at preparation, so each run of the statement,
        ' including a rerun after a reconnect, sends the properties' latest values.
        Result = sbc.CommandInsert(_table, _params, Me.Timeout, sbs)
        sbs.AddResult(Result, False)

    End Sub


End Class
End Namespace
