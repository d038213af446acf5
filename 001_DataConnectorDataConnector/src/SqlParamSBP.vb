' Named parameter that also refers to a batch property. PropertyName is fixed at construction,
' while the BatchProperty object starts as Nothing and is assigned later through Property. Name,
' value and DBNull handling come from SqlParam.
Imports DataConnector.DataConnector.Batches

Public Class SqlParamSBP

#Region "Declarations"

    Inherits SqlParam

    Implements ISqlParamSBP

    Private _sbp As BatchProperty
    Private _propertyName As String

#End Region

#Region "Ctors"

    ''' <summary>
    ''' The value starts as Nothing and RemoveDbNull as True.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal propertyName As String)
        MyBase.New(name, Nothing, True)
        _propertyName = propertyName
    End Sub

    Public Sub New(ByVal name As String, ByVal propertyName As String, ByVal value As Object, ByVal removeDbNull As Boolean)
        MyBase.New(name, value, removeDbNull)
        _propertyName = propertyName
    End Sub

#End Region

#Region "ISqlParamSBP specific properties"

    Public Property [Property]() As BatchProperty Implements ISqlParamSBP.Property
        Get
            Return _sbp
        End Get
        Set(ByVal value As BatchProperty)
            _sbp = value
        End Set
    End Property

    Public ReadOnly Property PropertyName() As String Implements ISqlParamSBP.PropertyName
        Get
            Return _propertyName
        End Get
    End Property

#End Region

End Class
