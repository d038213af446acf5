''' <summary>
''' The setup program's shared objects.
''' </summary>
Friend Module Fncs

    ''' <summary>
    ''' The one DataConnector engine whose pools test the login.
    ''' </summary>
    Friend ReadOnly DBEngine As New DataConnector.DataConnector.Engine

End Module
