Namespace Batches
''' <summary>
''' A named value shared by the commands of one batch. One step writes it, and later commands copy
''' it into their parameters just before they run.
''' </summary>
Public Class BatchProperty
    Inherits Object

    Private _name As String
    Private _value As Object
    Private _initialValue As Object

    ''' <summary>
    ''' new instance
    ''' </summary>
    ''' <param name="name">name</param>
    Public Sub New(ByVal name As String)
        _name = name
        _value = Nothing
        _initialValue = Nothing
    End Sub

    ''' <summary>
    ''' new instance
    ''' </summary>
    ''' <param name="name">name</param>
    ''' <param name="initialValue">initial value for resetting</param>
    Public Sub New(ByVal name As String, ByVal initialValue As Object)
        _name = name
        _value = initialValue
        _initialValue = initialValue
    End Sub

    ''' <summary>
    ''' Reset property to initial state
    ''' </summary>
    Friend Sub ResetProperty()
        ' Restores the value given to the constructor. A property created with only a name resets
        ' to Nothing.
        _value = _initialValue
    End Sub

    ''' <summary>
    ''' name
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' value
    ''' </summary>
    Public Property Value As Object
        Get
            Return _value
        End Get
        Set(value As Object)
            ' DBNull is stored as Nothing, so a database null and an unset value look the same to
            ' readers.
            _value = If(value IsNot Nothing AndAlso IsDBNull(value), Nothing, value)
        End Set
    End Property

End Class
End Namespace
