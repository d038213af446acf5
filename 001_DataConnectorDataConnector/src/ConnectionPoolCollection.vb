' Keeps connection pools by name and tracks which one is the default. A pool becomes default only
' by raising its SetAsDefault event. The collection subscribes to that event in Create and
' unsubscribes in Close, and closing the default pool clears the default. A Nothing or empty name
' resolves to the default pool.
Imports DataConnector.DataConnector.Results
Imports DataConnector.DataConnector.Metadata

Public Class ConnectionPoolCollection
    Private _dict As Dictionary(Of String, ConnectionPool)
    Private _defaultPool As ConnectionPool
    Private _metadataLoadedImmediately As Boolean

    Friend Sub New()
        _dict = New Dictionary(Of String, ConnectionPool)
    End Sub

    '- using name = nothing for close default pool
    Public Sub Close(ByVal name As String)
        Dim pool As ConnectionPool = Nothing
        ' An unregistered name is ignored, as is an empty or Nothing name when no default pool is
        ' set.
        If name IsNot Nothing AndAlso name <> "" Then
            If Not _dict.TryGetValue(name, pool) Then
                Exit Sub
            End If
        ElseIf _defaultPool Is Nothing Then
            Exit Sub
        Else
            pool = _defaultPool
        End If
        RemoveHandler pool.SetAsDefault, AddressOf SetAsDefaultPoolEvent
        If Object.Equals(_defaultPool, pool) Then
            _defaultPool = Nothing
        End If
        ' Removal uses pool.Name, which equals the key used in Create because both come from
        ' cpp.Name.
        _dict.Remove(pool.Name)
        pool.Close()
    End Sub

    Public Sub CloseAll()
        ' Names are copied first because Close removes entries from _dict while the loop runs.
        Dim pList As List(Of String) = New List(Of String)(_dict.Keys)

        Dim name As String
        For Each name In pList
            Close(name)
        Next
    End Sub

    Public Function Create(ByVal cpp As ConnectionPoolParams) As ConnectionPool
        ' The dictionary uses default string comparison, so pool names differing only in case are
        ' distinct.
        If _dict.ContainsKey(cpp.Name) Then
            Throw New ArgumentException("Connection pool name exists.")
        End If
        Dim pool As ConnectionPool = New ConnectionPool(cpp)
        '- event handler
        AddHandler pool.SetAsDefault, AddressOf SetAsDefaultPoolEvent
        _dict.Add(cpp.Name, pool)
        ' LoadMetadata connects right away and can throw; by then the pool is already added to
        ' _dict.
        If cpp.LoadMetadataImmediatelly Then
            pool.LoadMetadata()
            ' This flag only ever turns on: it records that at least one pool loaded metadata at
            ' creation.
            _metadataLoadedImmediately = True
        End If
        Return pool
    End Function
    Private Sub SetAsDefaultPoolEvent(ByVal sender As Object, ByVal e As EventArgs)
        If Not Object.Equals(_defaultPool, sender) Then
            _defaultPool = DirectCast(sender, ConnectionPool)
        End If
    End Sub
    Public ReadOnly Property DefaultPool As ConnectionPool
        Get
            Return _defaultPool
        End Get
    End Property

    Default Public ReadOnly Property Pool(ByVal name As String) As ConnectionPool
        Get
            If name Is Nothing OrElse name = "" Then
                Return _defaultPool
            Else
                Dim cpl As ConnectionPool = Nothing
                _dict.TryGetValue(name, cpl)
                Return cpl
            End If
        End Get
    End Property

    Public ReadOnly Property MetadataLoadedImmediately As Boolean
        Get
            Return _metadataLoadedImmediately
        End Get
    End Property
End Class
