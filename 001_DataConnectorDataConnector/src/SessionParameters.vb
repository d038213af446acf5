''' <summary>
''' Holds per-session settings read by the connection wrapper: the default command timeout used when
''' a command's timeout is -2 (20 seconds), whether PRINT messages are dropped, and a reconnect
''' count.
''' </summary>
Public Class SessionParameters

    Friend Sub New()
        CommandTimeout = 20
        SuppressPrints = False
        TryReconnectsCount = 2
    End Sub

    Public Property CommandTimeout As Integer

    Public Property SuppressPrints As Boolean
        Get
            Return _SuppressPrints
        End Get
        Set(value As Boolean)
            _SuppressPrints = value
        End Set
    End Property
    Private _SuppressPrints As Boolean

    Public Property TryReconnectsCount As Integer

End Class
