''' <summary>
''' Exception for a failed service call that carries the service status code and an optional
''' reference number, and prefixes the message with "ISDS: ", so "timeout" reads "ISDS: timeout".
''' </summary>
Public Class ISDSException
    Inherits Exception

    Private _statusCode As String
    Private _refNumber As String

    Friend Sub New(statusCode As String, msg As String)
        MyBase.New("ISDS: " & msg)
        _statusCode = statusCode
    End Sub

    Friend Sub New(statusCode As String, msg As String, refNumber As String)
        MyBase.New("ISDS: " & msg)
        _statusCode = statusCode
        _refNumber = refNumber
    End Sub

    Public ReadOnly Property StatusCode As String
        Get
            Return _statusCode
        End Get
    End Property

    Public ReadOnly Property RefNumber As String
        Get
            Return _refNumber
        End Get
    End Property
End Class
