Namespace MSSQL
''' <summary>
''' Parallel tables, all indexed 0 to 22 in the same order. That order follows SqlDbType numbering,
''' so an index works both as the .NET type code and as a SqlDbType. Adding or moving a type means
''' changing all seven arrays together.
''' </summary>
Public Class Types
    ''' <summary>
    ''' Filled once by the shared constructor before any Types member is first used. Every lookup
    ''' here and in TypeInfo reads whichever array is stored in these Public Shared fields at call
    ''' time, so all seven must keep the same length and order.
    ''' </summary>
    Public Shared SQLTypeNames As String()
    ''' <summary>
    ''' GetSQLXTypeByEnumTypeName and the string overload of TypeInfo.CreateInfo compare against
    ''' this array with exact equality, so each entry must stay lowercase and match the name at the
    ''' same index.
    ''' </summary>
    Public Shared SQLTypeNamesLow As String()
    ''' <summary>
    ''' Lookups return the first matching index, so each code must appear only once. Every entry
    ''' fits in a Byte; the largest is 239 for nchar.
    ''' </summary>
    Public Shared SQLXTypeCodes As Byte()
    ''' <summary>
    ''' Copied unchanged into TypeInfo.lenMax for the same index.
    ''' </summary>
    Public Shared SQLTypeLen As Short()
    ''' <summary>
    ''' Copied into TypeInfo.lenDefault. At every index the default does not exceed the maximum in
    ''' SQLTypeLen, for example 50 against 4000 for nvarchar.
    ''' </summary>
    Public Shared SQLTypeLenDefault As Short()
    ''' <summary>
    ''' GetInfoType turns any nonzero entry into TypeInfo.isRef = True.
    ''' </summary>
    Public Shared SQLTypeRef As Byte()
    ''' <summary>
    ''' GetInfoType splits each entry into the two TypeInfo resize flags, comparing it with 1 and
    ''' with 2.
    ''' </summary>
    Public Shared SQLTypeSizeChange As Byte()

    ''' <summary>
    ''' Values are the xtype codes stored in syscolumns. numeric, sql_variant and sysname have no
    ''' entry in the tables below, so code lookups for them throw.
    ''' </summary>
    Enum SQLXTypeEnum
        bigint = 127
        binary = 173
        bit = 104
        datetime = 61
        [decimal] = 106
        [float] = 62
        [char] = 175
        image = 34
        [int] = 56
        money = 60
        nchar = 239
        ntext = 99
        numeric = 108
        nvarchar = 231
        real = 59
        smalldatetime = 58
        smallint = 52
        smallmoney = 122
        sql_variant = 98
        ''' <summary>
        ''' 256 is outside the Byte range. Converting this member to the Byte parameter of the Types
        ''' lookups overflows before any search runs.
        ''' </summary>
        sysname = 256
        text = 35
        timestamp = 189
        tinyint = 48
        uniqueidentifier = 36
        varbinary = 165
        varchar = 167
    End Enum

    ''' <summary>
    ''' Every array below has 23 entries. Reading one index across all of them gives one type. For
    ''' example, index 12 yields "NVarChar", "nvarchar", xtype 231, max 4000, default 50, not a
    ''' reference type, and length-resizable.
    ''' </summary>
    Shared Sub New()
        ' Spelled as the SqlDbType member names.
        SQLTypeNames = {"BigInt", _
                        "Binary", _
                        "Bit", _
                        "Char", _
                        "DateTime", _
                        "Decimal", _
                        "Float", _
                        "Image", _
                        "Int", _
                        "Money", _
                        "NChar", _
                        "NText", _
                        "NVarChar", _
                        "Real", _
                        "UniqueIdentifier", _
                        "SmallDateTime", _
                        "SmallInt", _
                        "SmallMoney", _
                        "Text", _
                        "Timestamp", _
                        "TinyInt", _
                        "VarBinary", _
                        "VarChar"}

        ' Lowercase copy used for name lookups.
        SQLTypeNamesLow = {"bigint", _
                        "binary", _
                        "bit", _
                        "char", _
                        "datetime", _
                        "decimal", _
                        "float", _
                        "image", _
                        "int", _
                        "money", _
                        "nchar", _
                        "ntext", _
                        "nvarchar", _
                        "real", _
                        "uniqueidentifier", _
                        "smalldatetime", _
                        "smallint", _
                        "smallmoney", _
                        "text", _
                        "timestamp", _
                        "tinyint", _
                        "varbinary", _
                        "varchar"}

        ' Each position matches the name at the same index. Index 3 is char with 175, and index 14
        ' is uniqueidentifier with 36.
        SQLXTypeCodes = {127, _
                         173, _
                         104, _
                         175, _
                         61, _
                         106, _
                         62, _
                         34, _
                         56, _
                         60, _
                         239, _
                         99, _
                         231, _
                         59, _
                         36, _
                         58, _
                         52, _
                         122, _
                         35, _
                         189, _
                         48, _
                         165, _
                         167}

        ' Largest allowed length per type. Fixed-size types carry their storage size, and nchar
        ' and nvarchar allow half the 8000 of char and varchar.
        SQLTypeLen = {8, _
                      8000, _
                      1, _
                      8000, _
                      8, _
                      17, _
                      8, _
                      16, _
                      4, _
                      8, _
                      4000, _
                      16, _
                      4000, _
                      4, _
                      16, _
                      4, _
                      2, _
                      4, _
                      16, _
                      8, _
                      1, _
                      8000, _
                      8000}

        ' Length used when none is given, for example 50 for varchar and 10 for char.
        SQLTypeLenDefault = {8, _
                             50, _
                             1, _
                             10, _
                             8, _
                             9, _
                             8, _
                             16, _
                             4, _
                             8, _
                             10, _
                             16, _
                             50, _
                             4, _
                             16, _
                             4, _
                             2, _
                             4, _
                             16, _
                             8, _
                             1, _
                             50, _
                             50}

        ' 1 marks text, ntext and image.
        SQLTypeRef = {0, _
                      0, _
                      0, _
                      0, _
                      0, _
                      0, _
                      0, _
                      1, _
                      0, _
                      0, _
                      0, _
                      1, _
                      0, _
                      0, _
                      0, _
                      0, _
                      0, _
                      0, _
                      1, _
                      0, _
                      0, _
                      0, _
                      0}

        ' 0 means fixed size. 1 means the length can change (binary, char, nchar, nvarchar,
        ' varbinary, varchar). 2 means precision and scale can change (decimal).
        SQLTypeSizeChange = {0, _
                             1, _
                             0, _
                             1, _
                             0, _
                             2, _
                             0, _
                             0, _
                             0, _
                             0, _
                             1, _
                             0, _
                             1, _
                             0, _
                             0, _
                             0, _
                             0, _
                             0, _
                             0, _
                             0, _
                             0, _
                             1, _
                             1}
    End Sub

    ''' <summary>
    ''' The returned table index is the .NET type code. Unknown codes throw rather than return -1.
    ''' </summary>
    Public Shared Function GetNETTypeCodeBySQLXTypeCode(sqlXTypeCode As Byte) As Integer
        ' A linear scan over the 23 codes where the first match wins. For example, 231 stops at
        ' index 12, which is NVarChar.
        For rv As Integer = 0 To SQLXTypeCodes.Length - 1
            If SQLXTypeCodes(rv) = sqlXTypeCode Then
                Return rv
            End If
        Next
        ' Reached only when no entry matches, for example 108 (numeric) or 98 (sql_variant).
        Throw New System.Exception("GetNETTypeCodeBySQLXTypeCode failed because xtype code '" & sqlXTypeCode & "' was not found.")
    End Function

    ''' <summary>
    ''' Same scan as GetNETTypeCodeBySQLXTypeCode, but it returns the SqlDbType-style name at the
    ''' matching index. For example, 167 returns "VarChar".
    ''' </summary>
    Public Shared Function GetNETTypeNameBySQLXTypeCode(sqlXTypeCode As Byte) As String
        For rv As Integer = 0 To SQLXTypeCodes.Length - 1
            If SQLXTypeCodes(rv) = sqlXTypeCode Then
                Return SQLTypeNames(rv)
            End If
        Next
        Throw New System.Exception("GetNETTypeNameBySQLXTypeCode failed because xtype code '" & sqlXTypeCode & "' was not found.")
    End Function

    ''' <summary>
    ''' Byte rules out negatives, so only 23 and above are rejected.
    ''' </summary>
    Public Shared Function GetSQLXTypeByEnumTypeCode(enumTypeCode As Byte) As Byte
        ' Rejecting here gives a descriptive exception instead of an index error from the array.
        ' For example, 22 returns 167 (varchar), and 23 throws.
        If enumTypeCode > 22 Then Throw New System.Exception("GetSQLXTypeByEnumTypeCode failed because typecode is out of range.")
        Return SQLXTypeCodes(enumTypeCode)
    End Function

    ''' <summary>
    ''' Case-insensitive: the argument is lowered and compared with SQLTypeNamesLow.
    ''' </summary>
    Public Shared Function GetSQLXTypeByEnumTypeName(enumTypeName As String) As Byte
        ' The check must come before ToLower, which cannot be called on Nothing.
        If enumTypeName Is Nothing Then Throw New System.Exception("GetSQLXTypeByEnumTypeName failed because typename argument is null.")
        ' ToLower without arguments follows the current culture's casing rules.
        Dim typeLowName As String = enumTypeName.ToLower()
        ' The loop bound comes from SQLTypeNames while the body reads SQLTypeNamesLow and
        ' SQLXTypeCodes, which relies on the equal lengths. For example, "NVarChar" becomes
        ' "nvarchar", matches index 12 and returns 231.
        For rv As Integer = 0 To Types.SQLTypeNames.Length - 1
            If Types.SQLTypeNamesLow(rv) = typeLowName Then
                Return Types.SQLXTypeCodes(rv)
            End If
        Next
        ' An empty string also ends here, since no table entry is empty.
        Throw New System.Exception("GetSQLXTypeByEnumTypeName failed because typename '" & enumTypeName & "' was not found.")
    End Function

End Class

''' <summary>
''' Read-only snapshot of one row of the Types tables.
''' </summary>
Public Class TypeInfo
    ''' <summary>
    ''' Stored as Byte but exposed through the xtype property as Short, so the value widens on every
    ''' read.
    ''' </summary>
    Private _xtype As Byte
    Private _name As String
    Private _nameLow As String
    Private _lenMax As Short
    Private _lenDef As Short
    Private _isRef As Boolean
    Private _allowResizeLen As Boolean
    Private _allowResizePrecScale As Boolean

    ''' <summary>
    ''' Private, so instances come only from GetInfoType, and each one mirrors a single row of the
    ''' Types tables.
    ''' </summary>
    Private Sub New(xtype As Short,
                    name As String,
                    nameLow As String,
                    lenMax As Short,
                    lenDef As Short,
                    isRef As Boolean,
                    allowResizeLen As Boolean,
                    allowResizePrecScale As Boolean)
        ' Narrowed to Byte; every code in SQLXTypeCodes fits.
        _xtype = xtype
        _name = name
        _nameLow = nameLow
        _lenMax = lenMax
        _lenDef = lenDef
        _isRef = isRef
        _allowResizeLen = allowResizeLen
        _allowResizePrecScale = allowResizePrecScale
    End Sub

    ''' <summary>
    ''' The parameter is an Integer compared against Byte entries. Values outside 0 to 255, such as
    ''' 256 for sysname, simply find no match and throw "not found" here, where the Byte-typed
    ''' methods in Types would overflow instead.
    ''' </summary>
    Public Shared Function CreateInfo(xtype As Integer) As TypeInfo
        ' -1 is the "not found" marker, since valid indexes run from 0 to 22.
        Dim index As Integer = -1
        For i As Integer = 0 To Types.SQLXTypeCodes.Length - 1
            If Types.SQLXTypeCodes(i) = xtype Then
                index = i
                Exit For
            End If
        Next
        ' Unknown codes, for example 108 (numeric), stop here before GetInfoType could index with
        ' -1.
        If index = -1 Then Throw New Exception("SQL type was not found.")
        Return GetInfoType(index)
    End Function

    ''' <summary>
    ''' The argument is compared as given, so it must already be lowercase. "VarChar" is not found.
    ''' </summary>
    Public Shared Function CreateInfo(sqltypename As String) As TypeInfo
        ' VB string equality treats Nothing as an empty string. A Nothing argument therefore
        ' matches no entry and ends at the not-found exception rather than a null error.
        Dim index As Integer = -1
        ' Bounded by SQLXTypeCodes while reading SQLTypeNamesLow, which works only because both
        ' arrays hold 23 entries.
        For i As Integer = 0 To Types.SQLXTypeCodes.Length - 1
            If Types.SQLTypeNamesLow(i) = sqltypename Then
                index = i
                Exit For
            End If
        Next
        If index = -1 Then Throw New Exception("SQL type was not found.")
        Return GetInfoType(index)
    End Function

    ''' <summary>
    ''' Builds a snapshot by copying each table at one index. For example, index 5 gives xtype 106,
    ''' "Decimal", lenMax 17, lenDefault 9, isRef False, allowResizeLen False and
    ''' allowResizePrecScale True. IIf returns Object, and each result is converted to Boolean for
    ''' the constructor.
    ''' </summary>
    Private Shared Function GetInfoType(index As Integer) As TypeInfo
        ' A SQLTypeSizeChange value other than 1 or 2 leaves both resize flags False.
        Return New TypeInfo(Types.SQLXTypeCodes(index), _
                            Types.SQLTypeNames(index), _
                            Types.SQLTypeNamesLow(index), _
                            Types.SQLTypeLen(index), _
                            Types.SQLTypeLenDefault(index), _
                            Types.SQLTypeRef(index) <> 0, _
                            IIf(Types.SQLTypeSizeChange(index) = 1, True, False), _
                            IIf(Types.SQLTypeSizeChange(index) = 2, True, False))
    End Function

    ''' <summary>
    ''' Returns the widened Byte code, for example 231 for nvarchar.
    ''' </summary>
    Public ReadOnly Property xtype() As Short
        Get
            Return _xtype
        End Get
    End Property

    ''' <summary>
    ''' Spelled like the SqlDbType member, for example "NVarChar".
    ''' </summary>
    Public ReadOnly Property name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Lowercase form matching the string overload of CreateInfo, for example "nvarchar".
    ''' </summary>
    Public ReadOnly Property nameLow() As String
        Get
            Return _nameLow
        End Get
    End Property

    ''' <summary>
    ''' For example, 4000 for nvarchar and 8000 for varchar.
    ''' </summary>
    Public ReadOnly Property lenMax() As Short
        Get
            Return _lenMax
        End Get
    End Property

    ''' <summary>
    ''' For example, 50 for varchar and 10 for char.
    ''' </summary>
    Public ReadOnly Property lenDefault() As Short
        Get
            Return _lenDef
        End Get
    End Property

    ''' <summary>
    ''' True only for rows whose SQLTypeRef entry is nonzero.
    ''' </summary>
    Public ReadOnly Property isRef() As Boolean
        Get
            Return _isRef
        End Get
    End Property

    ''' <summary>
    ''' Never True together with allowResizePrecScale, because each SQLTypeSizeChange entry equals
    ''' at most one of 1 and 2. Both are False for fixed-size types such as int.
    ''' </summary>
    Public ReadOnly Property allowResizeLen() As Boolean
        Get
            Return _allowResizeLen
        End Get
    End Property

    ''' <summary>
    ''' Among the current rows, only decimal sets this.
    ''' </summary>
    Public ReadOnly Property allowResizePrecScale() As Boolean
        Get
            Return _allowResizePrecScale
        End Get
    End Property

End Class
End Namespace
