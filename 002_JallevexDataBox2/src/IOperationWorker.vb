''' <summary>
''' Workerove rozhraní
''' </summary>
Public Interface IOperationWorker
    ''' <summary>
    ''' fEx is ByRef, so the implementation can hand an exception back to the caller through it.
    ''' </summary>
    Sub Start(ByRef fEx As Exception)
    ''' <summary>
    ''' InterOpObject calls this only while its State is Working.
    ''' </summary>
    Sub StopByUser()
End Interface
