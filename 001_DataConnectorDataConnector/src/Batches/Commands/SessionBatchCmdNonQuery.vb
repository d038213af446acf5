Namespace Batches.Commands
''' <summary>
''' <para lang="cs">Entita pro uložení informace o příkazu v databázové dávce pro nonquery</para>
''' <para lang="en">Entity for storing information about batch statement in session batch NonQuery</para>
''' </summary>
Friend Class SessionBatchCmdNonQuery
    Inherits SessionBatchCmdBase

#Region "Constructor"

    Friend Sub New(ByVal command As String,
                   ByVal timeout As Integer, sbs As SessionBatchState,
                   ByRef fEx As Exception)
        MyBase.New(SqlSessionBatchStatementTypeEnum.NonQuery, timeout)
        ' A missing or empty command text is reported through fEx, with the statement type and
        ' "Command" as arguments.
        If command Is Nothing OrElse command = "" Then
            Dim args() As String = {Type.ToString(), "Command"}
            fEx = New SqlBatchPrepareException("EX_SQL_BATCHPREPRARE_PARAMCANTBENULL",
                                               args)
        Else
            _command = command
        End If
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Command
    ''' </summary>
    Private _command As String

#End Region

    Friend Overrides Sub Exec(ByVal sbc As BatchHelper, sbs As SessionBatchState)
        ' The result is given to the state, so the following steps can see it as LastResult.
        Result = sbc.NonQueryCommand(_command, Me.Timeout, sbs)
        sbs.AddResult(Result, False)
    End Sub

End Class
End Namespace
