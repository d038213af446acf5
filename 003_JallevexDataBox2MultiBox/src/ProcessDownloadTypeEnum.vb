''' <summary>
''' What frmOutgoingMessages looks up and stores: the sent messages themselves or their ZFO files.
''' </summary>
Public Enum ProcessDownloadTypeEnum
    Message = 0
    Zfo = 1
End Enum
