' Defines the integer and byte codes for SQL result, statement, connection and transaction states,
' log levels, batch statement kinds and routine metadata. Only the first two enums sit in
' namespace MSSQL; the rest are declared outside it.
Namespace MSSQL
Public Enum SQLResultStateEnum As Integer
    OK = 0
    UserError = 1
    SQLError = 2
    CoreError = 3
End Enum

Public Enum SQLLogTypeEnum As Byte
    Info = 0
    Warning = 1
    Critical = 2
    ''' <summary>
    ''' Security is &amp;H10 (16), set apart from the 0–2 severity levels.
    ''' </summary>
    Security = &H10
End Enum
End Namespace

Public Enum SqlStmtEventTypeEnum As Byte
    USERERROR = 1
    SQLERROR = 2
    PRINT = 8
End Enum

Public Enum SqlConnectStateEnum As Byte
    Ok = 1
    Exception = 2
End Enum

Public Enum SqlSessionBatchStatementTypeEnum As Byte
    StmtSelect = 1
    StmtInsert = 2
    StmtUpdate = 3
    StmtDelete = 4
    NonQuery = 14
    TableFirstFreeValue = 15
    StoredProcedure = 16
    SetLastResultScalarAsSBP = 64
End Enum

Public Enum SqlStmtStateEnum As Byte
    Pending = 0
    OK = 1
    ''' <summary>
    ''' Every value from 32 upward is a failure kind.
    ''' </summary>
    UserError = 32
    SystemError = 33
    ConnectionError = 34
    ExecTimeout = 38
    PrimaryKeyViolation = &H40 '64
    ForeignKeyViolation = &H41
    RoutineMetadataSPNotFound = &H5E
    RoutineMetadataSPParamsCountDiff = &H5F
End Enum

Public Enum SqlStmtParamsModeEnum As Byte
    ReturnAllParams = 0
    ReturnOnlyRWParams = 1
End Enum

Public Enum SelectStrategy As Integer
    SELECTONLY = 0
End Enum

Public Enum SqlTransactionHandlingEnum As Byte
    NoTransaction = 0
    TransactionPending = 1
    TransactionWillBegin = 4
    Commited = 8
    Rollbacked = 16
End Enum

Public Enum MetadataRoutineTypeEnum As Byte
    SQLPROCEDURE = 1
    SQLFUNCTION = 2
End Enum

Public Enum MetadataParamModeTypeEnum As Byte
    UNKNOWN = 0
    ''' <summary>
    ''' IN is bracketed because it is a Visual Basic keyword; INOUT's 3 equals IN Or OUT.
    ''' </summary>
    [IN] = 1
    OUT = 2
    INOUT = 3
End Enum
