Namespace My.Resources

    ''' <summary>
    ''' Typed access to the library's messages (Resources.resx).
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' Created on the first read of ResourceManager and then reused by every later string
        ''' lookup.
        ''' </summary>
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    ' The base name must match the embedded resources of this assembly, or
                    ' GetString throws MissingManifestResourceException.
                    _resourceManager = New Global.System.Resources.ResourceManager("DataConnector.DataConnector.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend ReadOnly Property EX_MSG_NOTFOUND As String
            Get
                ' The lookup uses the current UI culture and returns Nothing when the key is
                ' absent.
                Return ResourceManager.GetString("EX_MSG_NOTFOUND")
            End Get
        End Property

    End Module
End Namespace
