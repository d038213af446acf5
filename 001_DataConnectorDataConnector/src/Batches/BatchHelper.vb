Imports DataConnector.DataConnector.Results

Namespace Batches
''' <summary>
''' <para lang="cs">Třída zastupující databázový požadavek v databázové dávce v datové vrstě</para>
''' <para lang="en">Class that represents SQL command in session batch in the data layer</para>
''' </summary>
Friend Class BatchHelper
    Inherits SessionStmt

#Region "Constructor"

    ''' <summary>
    ''' A new instance is made for each ExecuteBatch over the session's pool and database object.
    ''' Each method wraps one SessionStmt call. It creates the result object that the base call
    ''' fills in, and passes the batch state through.
    ''' </summary>
    Friend Sub New(ByVal pool As ConnectionPool,
                   ByVal sdb As SessionDbObject)
        MyBase.New(pool, sdb)
    End Sub

#End Region

#Region "Statements"

    Friend Function CommandDelete(ByVal table As String,
                                  ByVal keys As SqlParam(),
                                  ByVal timeout As Integer,
                                  ByVal sbs As SessionBatchState) _
            As StmtCommandResult
        ' The base call fills in the result object it is given. This wrapper only creates that
        ' object and hands it back.
        Dim result As StmtCommandResult = New StmtCommandResult
        MyBase.CommandDelete(table, keys, timeout, result, sbs)
        Return result
    End Function

    Private Function CommandInsertInternal(ByVal table As String,
                                           ByVal params As SqlParam(),
                                           ByVal returnIdentity As Boolean,
                                           ByVal timeout As Integer,
                                           ByVal sbs As SessionBatchState) _
            As StmtCommandResult
        Dim result As StmtCommandResult
        ' With returnIdentity the result must be a StmtReturnScalarValueResult, so a later
        ' SetLastResultScalarAsSBP step can copy its Value.
        If returnIdentity Then
            result = New StmtReturnScalarValueResult()
        Else
            result = New StmtCommandResult
        End If
        MyBase.CommandInsert(table, params, returnIdentity, timeout, result, sbs)
        Return result
    End Function

    Friend Function CommandInsert(ByVal table As String,
                                  ByVal params As SqlParam(),
                                  ByVal timeout As Integer,
                                  ByVal sbs As SessionBatchState) _
            As StmtCommandResult
        Return CommandInsertInternal(table, params,
                                     False, timeout, sbs)
    End Function

    Friend Function CommandInsertWithReturnIdentity(ByVal table As String,
                                           ByVal params As SqlParam(),
                                           ByVal timeout As Integer, sbs As SessionBatchState) _
            As StmtReturnScalarValueResult
        ' This DirectCast cannot fail, because returnIdentity True always creates a
        ' StmtReturnScalarValueResult.
        Return DirectCast(CommandInsertInternal(table, params, True, timeout, sbs),
                          StmtReturnScalarValueResult)
    End Function

    Friend Function CommandSelect(ByVal command As String,
                                  ByVal timeout As Integer, sbs As SessionBatchState) _
            As StmtCommandResult
        ' This overload always reads metadata.
        Return CommandSelect(command, timeout, True,
                             sbs)
    End Function

    Friend Function CommandSelect(ByVal command As String,
                                  ByVal timeout As Integer,
                                  ByVal readMetadata As Boolean, sbs As SessionBatchState) _
            As StmtCommandResult
        Dim result As StmtCommandResult = New StmtCommandResult
        MyBase.CommandSelect(command, timeout, readMetadata, result, sbs)
        Return result
    End Function

    Friend Function CommandUpdate(ByVal table As String,
                                  ByVal params As SqlParam(),
                                  ByVal keys As SqlParam(),
                                  ByVal timeout As Integer, sbs As SessionBatchState) _
            As StmtCommandResult
        Dim result As StmtCommandResult = New StmtCommandResult
        MyBase.CommandUpdate(table, params, keys, timeout, result, sbs)
        Return result
    End Function

    Friend Function ExecuteStoredProcedure(ByVal name As String,
                            ByVal params As ISqlParam(),
                            ByVal mode As SqlStmtParamsModeEnum,
                            ByVal timeout As Integer, sbs As SessionBatchState) _
            As StmtResult
        ' The object is a StmtStoredProcedureResult but is returned as StmtResult. The
        ' ISqlParamValue overload returns the concrete type.
        Dim result As StmtStoredProcedureResult = New StmtStoredProcedureResult
        MyBase.StoredProcedure(name, params, mode, timeout, result, sbs)
        Return result
    End Function

    ''' <summary>
    ''' <para lang="cs">Provádí databázovou proceduru</para>
    ''' <para lang="en">Executes database stored procedure</para>
    ''' </summary>
    ''' <param name="name">
    ''' <para lang="cs">Jméno databázové procedury</para>
    ''' <para lang="en">Name of stored procedure</para>
    ''' </param>
    ''' <param name="values">
    ''' <para lang="cs">Hodnoty parametrů procedury</para>
    ''' <para lang="en">Values of stored procedure parameters</para>
    ''' </param>
    ''' <param name="sbs">
    ''' <para lang="cs">Stav databázové dávky</para>
    ''' <para lang="en">Session batch state</para>
    ''' </param>
    ''' <returns>
    ''' <para lang="cs">Instance s výsledky operace</para>
    ''' <para lang="en">Instance with operation results</para>
    ''' </returns>
    ''' <param name="timeout">
    ''' <para lang="cs">Časový limit pro provedení</para>
    ''' <para lang="en">Execution Timeout</para>
    ''' </param>
    ''' <remarks>
    ''' <para lang="cs">Vstupní a dle nastavení vstupně-výstupní hodnoty parametrů jsou načteny z <paramref name="values"/>.
    ''' Parametry a jejich typy jsou získány z databáze.</para>
    ''' <para lang="en">Input and/or input-output values of parameters are read from <paramref name="values"/>.
    ''' Parameters and its types are read from database itself.</para>
    ''' </remarks>
    Friend Function ExecuteStoredProcedure(ByVal name As String,
                            ByVal values As ISqlParamValue(),
                            ByVal mode As SqlStmtParamsModeEnum,
                            ByVal timeout As Integer,
                            sbs As SessionBatchState) _
                            As StmtStoredProcedureResult
        Dim result As StmtStoredProcedureResult =
          New StmtStoredProcedureResult
        MyBase.StoredProcedure(name, values, mode, timeout, result, sbs)
        Return result
    End Function

    Friend Function NonQueryCommand(ByVal command As String,
                                    ByVal timeout As Integer,
                                    ByVal sbs As SessionBatchState) _
            As StmtCommandResult
        Dim result As StmtCommandResult = New StmtCommandResult
        MyBase.NonQueryCommand(command, timeout, result, sbs)
        Return result
    End Function

    Friend Function TableFirstFreeValue(ByVal table As String,
                                        ByVal column As String,
                                        ByVal defaultValue As Integer,
                                        ByVal keys As SqlParam(),
                                        ByVal useTablockX As Boolean,
                                        ByVal timeout As Integer,
                                        ByVal sbs As SessionBatchState) _
                       As StmtReturnScalarValueResult
        ' The result is a scalar, so a SetLastResultScalarAsSBP step that follows can move its
        ' Value into a batch property.
        Dim result As StmtReturnScalarValueResult = New StmtReturnScalarValueResult
        MyBase.TableFirstFreeValue(table, column, defaultValue, keys, useTablockX,
                                       timeout, result, sbs)
        Return result
    End Function

#End Region

End Class
End Namespace
