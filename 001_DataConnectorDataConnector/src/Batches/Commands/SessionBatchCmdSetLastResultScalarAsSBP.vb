Imports DataConnector.DataConnector.Results

Namespace Batches.Commands
''' <summary>
''' <para lang="cs">Entita pro uložení informace o příkazu v databázové dávce pro SetLastResultScalarAsSBP</para>
''' <para lang="en">Entity for storing information about batch statement in session batch SetLastResultScalarAsSBP</para>
''' </summary>
Friend Class SessionBatchCmdSetLastResultScalarAsSBP
    Inherits SessionBatchCmdBase

#Region "Variables"

    ''' <summary>
    ''' Global property name
    ''' </summary>
    Private _gpName As String

    ''' <summary>
    ''' Index of result containing scalar
    ''' </summary>
    Private _resultIndex As Integer

    ''' <summary>
    ''' Row index of scalar in the result - default 0
    ''' </summary>
    Private _row As Integer

    ''' <summary>
    ''' Column index of scalar in the result - default 0
    ''' </summary>
    Private _column As Integer

#End Region

#Region "Constructor"

    ''' <summary>
    ''' By default the step reads result 0, row 0, column 0.
    ''' </summary>
    Friend Sub New(ByVal gpName As String)
        MyBase.New(SqlSessionBatchStatementTypeEnum.SetLastResultScalarAsSBP, 0)
        _gpName = gpName
        _resultIndex = 0
        _row = 0
        _column = 0
    End Sub

    Friend Sub New(ByVal gpName As String, ByVal resultIndex As Integer, ByVal row As Integer, ByVal column As Integer)
        MyBase.New(SqlSessionBatchStatementTypeEnum.SetLastResultScalarAsSBP, 0)
        _gpName = gpName
        _resultIndex = resultIndex
        _row = row
        _column = column
    End Sub

#End Region

    Friend Overrides Sub Exec(ByVal sbc As BatchHelper, sbs As SessionBatchState)
        ' With no previous result, nothing is copied and Result keeps its old value.
        If sbs.LastResult IsNot Nothing Then
            Dim gp As BatchProperty = sbs(_gpName)
            ' Only a scalar result is copied. Any other result, or an unknown property name,
            ' leaves the property as it was, but a StmtGlobalPropertyResult is still recorded.
            If gp IsNot Nothing AndAlso TypeOf sbs.LastResult Is StmtReturnScalarValueResult Then
                ' The property setter turns a DBNull scalar into Nothing.
                gp.Value = CType(sbs.LastResult, StmtReturnScalarValueResult).Value
            End If
            ' This result is not added to the state. LastResult still points at the earlier
            ' command, so two of these steps in a row read the same value.
            Result = New StmtGlobalPropertyResult(_gpName)
        End If
    End Sub

End Class
End Namespace
