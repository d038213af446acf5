' Holds one message from a statement run, either a SqlError or PRINT text, with Type telling
' which; the field for the other kind stays Nothing.
Imports System.Data.SqlClient

Public Class StmtEvent

#Region "Declarations"

    Private _type As SqlStmtEventTypeEnum
    Private _printText As String
    Private _error As SqlError

#End Region

#Region "Ctors"

    Friend Sub New(ByVal er As SqlError)
        ' Numbers from 50000 up are user-defined SQL Server messages, so 50001 gives USERERROR and
        ' 547 gives SQLERROR.
        _type = If(er.Number >= 50000, SqlStmtEventTypeEnum.USERERROR, SqlStmtEventTypeEnum.SQLERROR)
        _error = er
    End Sub

    Friend Sub New(ByVal printText As String)
        _type = SqlStmtEventTypeEnum.PRINT
        _printText = printText
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property Type() As SqlStmtEventTypeEnum
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property PrintText() As String
        Get
            Return _printText
        End Get
    End Property

    Public ReadOnly Property [Error]() As SqlError
        Get
            Return _error
        End Get
    End Property

#End Region

End Class
