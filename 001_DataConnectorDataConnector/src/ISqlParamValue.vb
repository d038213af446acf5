' Contract pairing an untyped parameter value with a RemoveDbNull flag.
Imports System.Runtime.CompilerServices

Public Interface ISqlParamValue
    Property Value As Object
    Property RemoveDbNull As Boolean
End Interface
