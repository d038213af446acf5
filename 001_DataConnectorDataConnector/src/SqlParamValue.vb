''' <summary>
''' Unnamed parameter value for positional procedure calls, where the i-th value feeds the
''' procedure's i-th parameter. As in SqlParam, the constructor keeps a value as given while the
''' Value setter stores DBNull as Nothing; RemoveDbNull defaults to True and is only stored here.
''' CreateParams wraps each argument in order, so CreateParams(1, "x") gives two objects, and no
''' arguments or a Nothing array give an empty array.
''' </summary>
Public Class SqlParamValue

    Implements ISqlParamValue

#Region "Declarations"

    Private _value As Object
    Private _removeDbNull As Boolean

#End Region

#Region "Ctors"

    Public Sub New()
        Me.New(Nothing, True)
    End Sub

    Public Sub New(ByVal value As Object)
        Me.New(value, True)
    End Sub

    Public Sub New(ByVal value As Object, ByVal removeDbNull As Boolean)
        _value = value
        _removeDbNull = removeDbNull
    End Sub

#End Region

#Region "ISqlParamValue specific properties"

    Public Property RemoveDbNull() As Boolean Implements ISqlParamValue.RemoveDbNull
        Get
            Return _removeDbNull
        End Get
        Set(ByVal value As Boolean)
            _removeDbNull = value
        End Set
    End Property

    Public Property Value() As Object Implements ISqlParamValue.Value
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = If(Not IsDBNull(value), value, Nothing)
        End Set
    End Property

#End Region

#Region "Public methods"

    Public Shared Function CreateParams(ByVal ParamArray values() As Object) As SqlParamValue()
        If values Is Nothing OrElse values.Length = 0 Then
            Return New SqlParamValue() {}
        Else
            Dim prms(values.Length - 1) As SqlParamValue
            Dim i As Integer
            For i = 0 To values.Length - 1
                prms(i) = New SqlParamValue(values(i))
            Next
            Return prms
        End If
    End Function

#End Region

End Class
