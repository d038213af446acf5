' Exception describing a failed statement: a SqlStmtStateEnum state, a numeric severity, and
' optionally the SqlError and object name it came from. The message is either given directly or
' built by GetResourceMsg from a resource name and its parameters. The first two constructors
' leave Error and Object as Nothing. SessionStmt raises it with severity 17 for a missing
' procedure and 16 for a parameter count mismatch.
Imports System.Data.SqlClient

Public Class SqlExecuteStmtException

#Region "Declarations"

    Inherits System.Exception

    Private _state As SqlStmtStateEnum
    Private _severity As Integer
    ''' <summary>
    ''' Set only by the constructor that takes a SqlError; Number reads it.
    ''' </summary>
    Private _error As SqlError
    Private _object As String

#End Region

#Region "Ctors"

    Friend Sub New(ByVal msg As String, ByVal severity As Integer, ByVal state As SqlStmtStateEnum, ByVal innerException As Exception)
        MyBase.New(msg, innerException)
        _severity = severity
        _state = state
    End Sub

    Friend Sub New(ByVal resName As String, ByVal params() As String, ByVal severity As Integer, ByVal state As SqlStmtStateEnum, ByVal innerException As Exception)
        MyBase.New(GetResourceMsg(resName, params), innerException)
        _severity = severity
        _state = state
    End Sub

    Friend Sub New(ByVal msg As String, ByVal severity As Integer, ByVal state As SqlStmtStateEnum, ByVal [error] As SqlError, ByVal [object] As String, ByVal innerException As Exception)
        MyBase.New(msg, innerException)
        _severity = severity
        _state = state
        _error = [error]
        _object = [object]
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property State() As SqlStmtStateEnum
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property Severity() As Integer
        Get
            Return _severity
        End Get
    End Property

    Public ReadOnly Property [Error]() As SqlError
        Get
            Return _error
        End Get
    End Property

    Public ReadOnly Property [Object]() As String
        Get
            Return _object
        End Get
    End Property

    ''' <summary>
    ''' SQL Server error number, or -1 when no SqlError was supplied.
    ''' </summary>
    Public ReadOnly Property Number() As Integer
        Get
            Return If(_error Is Nothing, -1, _error.Number)
        End Get
    End Property

#End Region

End Class
