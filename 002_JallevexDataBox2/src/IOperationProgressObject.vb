''' <summary>
''' Předpis uživatelského prostředí které chce zobrazovat průběh operace
''' </summary>
Public Interface IOperationProgressObject

    ''' <summary>
    ''' Ukončit prostředí procesu
    ''' </summary>
    Sub CloseObject(isOk As Boolean)

    ''' <summary>
    ''' Odeslat do uživatelksého prostředí vstup na základě žádosti
    ''' </summary>
    Sub SendMessage(dest As WorkerMessageTypeEnum, msg As String)

    ''' <summary>
    ''' Informace o aktuálním stavu
    ''' </summary>
    Sub ChangeActivitiesState(state As WorkerWorkStateEnum, msg As String)
    ''' <summary>
    ''' InterOpObject is the caller of CloseObject, SendMessage and ChangeActivitiesState on this
    ''' screen.
    ''' </summary>
    Sub Init(interOp As InterOpObject)
End Interface
