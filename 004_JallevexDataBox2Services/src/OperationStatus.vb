' Holds the code, message and reference number of a service status. Building it from tStatus
' copies the code and message and leaves RefNumber Nothing. The message-only constructor leaves
' both Code and RefNumber Nothing.
Imports System

Public Class OperationStatus
    Private _code As String
    Private _message As String
    Private _refNumber As String

    Public ReadOnly Property Code() As String
        Get
            Return _code
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property RefNumber() As String
        Get
            Return _refNumber
        End Get
    End Property

    Friend Sub New(status As ISDSServices.WSDM_Info.tStatus)
        Me.New(status.dmStatusCode, status.dmStatusMessage, Nothing)
    End Sub

    Private Sub New(code As String, message As String, refNumber As String)
        _code = code
        _message = message
        _refNumber = refNumber
    End Sub

    Friend Sub New(message As String)
        _message = message
    End Sub

End Class
