Imports DataConnector.DataConnector.Results

Namespace Batches.Commands
''' <summary>
''' <para lang="cs">Entita pro uložení informace o příkazu v databázové dávce</para>
''' <para lang="en">Entity for storing information about batch statement in session batch</para>
''' </summary>
Friend MustInherit Class SessionBatchCmdBase
    Inherits Object

#Region "Private Fields"

    ''' <summary>
    ''' Type of the statement in the batch
    ''' </summary>
    Private ReadOnly _type As SqlSessionBatchStatementTypeEnum

    ''' <summary>
    ''' Statement timeout
    ''' </summary>
    Private ReadOnly _timeout As Integer

    ''' <summary>
    ''' Result of statement execution
    ''' </summary>
    Private _result As StmtResult

    Private _sessionStmt As SessionStmt

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Type and timeout are fixed at construction. Timeout goes to the database call of each
    ''' statement. The SBP copy step passes 0 because it makes no call.
    ''' </summary>
    Protected Sub New(ByVal type As SqlSessionBatchStatementTypeEnum,
                      ByVal timeout As Integer)
        _type = type
        _timeout = timeout
    End Sub

#End Region

    ''' <summary>
    ''' Implementations store their outcome in Result. The delete, insert and non-query commands
    ''' also add it to sbs. The SBP copy step does not, so LastResult does not change.
    ''' </summary>
    Friend MustOverride Sub Exec(ByVal sbc As BatchHelper, sbs As SessionBatchState)

#Region "Properties"

    ''' <summary>
    ''' <para lang="cs">Typ příkazu v databázové dávce</para>
    ''' <para lang="en">Type of the statement in the batch</para>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Friend ReadOnly Property Type() _
      As SqlSessionBatchStatementTypeEnum
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' <para lang="cs">Časový limit příkazu</para>
    ''' <para lang="en">Timeout of the statement</para>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Friend ReadOnly Property Timeout() As Integer
        Get
            Return _timeout
        End Get
    End Property

    ''' <summary>
    ''' Replaced on every Exec, so after a rerun it holds only the latest outcome.
    ''' </summary>
    Friend Property Result() As StmtResult
        Get
            Return _result
        End Get
        Set(ByVal value As StmtResult)
            _result = value
        End Set
    End Property

#End Region

End Class
End Namespace
