''' <summary>
''' Receives rows as object arrays and a call when a result set completes.
''' </summary>
Public Interface IDbReader

    Sub ReaderResultComplete()
    Sub ReaderRowReaded(ByVal values() As Object, ByVal isLast As Boolean)

End Interface
