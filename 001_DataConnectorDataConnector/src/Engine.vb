''' <summary>
''' Entry point that owns one ConnectionPoolCollection, created with the engine and exposed
''' read-only.
''' </summary>
Public Class Engine
    Private _collPool As New ConnectionPoolCollection
    Public ReadOnly Property ConnectionPools As ConnectionPoolCollection
        Get
            Return _collPool
        End Get
    End Property
End Class
