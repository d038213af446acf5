''' <summary>
''' The Stopping states are intermediate. WorkerFinishedWork turns each into its matching
''' Stopped state when the worker reports failure.
''' </summary>
Public Enum WorkerWorkStateEnum
    Working = 1
    CompleteOk = 2
    StoppingByUser = 3
    StoppedByUser = 4
    StoppingByException = 5
    StoppedByException = 6
End Enum

Public Enum WorkerMessageTypeEnum
    ProgressBarSetMaxValue = 0
    ProgressBarAdd1ToValue = 1
    ProgressBarSetValue = 2
    ProgressBarFillToMax = 3
    ProgressBarFillToEmpty = 4
    FormCloseWithStatusOkCancel = 5
    ButtonCloseText = 6
    ButtonCloseEnableDisableByTRUE = 7
    LabelInfo1Text = 8
    LabelInfo2Text = 9
    LabelInfo3Text = 10
    LabelInfo4Text = 11
End Enum

''' <summary>
''' Logger message type for support update
''' </summary>
Public Enum LoggerMsgTypeEnum As Byte
    ''' <summary>
    ''' Values rise with severity in steps of ten, so levels can be compared numerically.
    ''' </summary>
    Debug = 10
    Info = 20
    Warning = 30
    [Error] = 40
    Critical = 50
End Enum

Public Enum LoggerMsgIdEnum
    OperationCanceledByUser = -2
End Enum

''' <summary>
''' Způsob uložení souborů ESS, pro úschovu a indexy souborů
''' </summary>
Public Enum StorageTypeEnum
    dataConnector = 0
    sqlOleDB = 1
End Enum

Public Enum CertificateTypeEnum
    ''' <summary>
    ''' None is 0, the default. UpdateFromConfig also resets to it when the configured
    ''' certificate is not found.
    ''' </summary>
    None
    Personal
    System
End Enum

''' <summary>
''' Způsoby ukládání 
''' </summary>
Public Enum ZfoPackStateEnum As Byte
    ''' <summary>
    ''' Nesbaleno
    ''' </summary>
    BinaryNotTry = 0
    ''' <summary>
    ''' Zabaleno
    ''' </summary>
    BinaryPacked = 1
    ''' <summary>
    ''' Neproběhlo balení
    ''' </summary>
    BinaryNotPacked = 2
    ''' <summary>
    ''' Uloženo v archivu
    ''' </summary>
    BinaryArchive = 8
    ''' <summary>
    ''' The values compose as flags. 8 marks archive, 16 or 32 mark XML, and the low bits 0, 1
    ''' and 2 give the packing state. For example, XMLArchive is 16 + 8 = 24 and XMLBinaryPacked
    ''' is 32 + 1 = 33.
    ''' </summary>
    XML = 16
    XMLArchive = 24
    XMLBinaryNotTry = 32
    XMLBinaryPacked = 33
    XMLBinaryNotPacked = 34
    XMLBinaryArchive = 40
End Enum
