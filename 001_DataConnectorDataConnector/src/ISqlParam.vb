''' <summary>
''' Value with a name; stored procedure parameters are matched by that name.
''' </summary>
Public Interface ISqlParam

    Inherits ISqlParamValue

    Property Name() As String

End Interface
