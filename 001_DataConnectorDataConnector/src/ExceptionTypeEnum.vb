''' <summary>
''' Every value except Info is a separate bit.
''' </summary>
Public Enum ExceptionTypeEnum As Byte
    Info = 0
    Warning = 1
    Critical = 2
    LogicError = 4
    FatalAndStop = 8
    [Security] = 16
End Enum
