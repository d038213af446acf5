''' <summary>
''' Rozhraní pro implementaci zápisu systémových událostí 
''' </summary>
Public Interface IEventLogHandler

    ''' <summary>
    ''' Informace
    ''' </summary>
    Sub Info(message As String)

    ''' <summary>
    ''' Varování
    ''' </summary>
    Sub Warning(message As String)

    ''' <summary>
    ''' Výjimka
    ''' </summary>
    Sub Exception(message As String, ex As System.Exception)
End Interface
