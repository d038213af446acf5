''' <summary>
''' Named parameter holding a value for a statement or procedure call. The constructor stores the
''' value as given, but the Value setter turns DBNull into Nothing, so a NULL output copied back
''' after a procedure call arrives as Nothing. A name alone gives the value Nothing, and
''' RemoveDbNull defaults to True and is only stored here. SessionStmt brackets Name as a column
''' name and binds Value.
''' </summary>
Public Class SqlParam

    Implements ISqlParam

#Region "Declarations"

    Private _name As String
    Private _value As Object
    Private _removeDbNull As Boolean

#End Region

#Region "Ctors"

    Public Sub New(ByVal name As String)
        Me.New(name, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Object)
        Me.New(name, value, True)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Object, ByVal removeDbNull As Boolean)
        _name = name
        _value = value
        _removeDbNull = removeDbNull
    End Sub

#End Region

#Region "ISqlParam specific properties"

    Public Property Name() As String Implements ISqlParam.Name
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property RemoveDbNull() As Boolean Implements ISqlParam.RemoveDbNull
        Get
            Return _removeDbNull
        End Get
        Set(ByVal value As Boolean)
            _removeDbNull = value
        End Set
    End Property

#End Region

#Region "ISqlParamValue specific properties"

    Public Property Value() As Object Implements ISqlParamValue.Value
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = If(Not IsDBNull(value), value, Nothing)
        End Set
    End Property

#End Region

End Class
