''' <summary>
''' Description of one result column taken from a schema row. The values are stored as given and
''' are read-only afterwards.
''' </summary>
Public Class StmtResultColumn

#Region "Declarations"

    ''' <summary>
    ''' The seven fields are assigned only in the constructor, and nothing else in the class writes
    ''' them, so an instance never changes after it is created.
    ''' </summary>
    Private _name As String
    Private _ordinal As Integer
    Private _type As Type
    Private _size As Integer
    Private _precision As Integer
    Private _scale As Integer
    Private _allowDbNull As Boolean

#End Region

#Region "Ctors"

    ''' <summary>
    ''' No argument is checked, so a Nothing name or type, or a negative ordinal, size, precision or
    ''' scale, is kept exactly as passed and later returned by the matching property.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal ordinal As Integer, ByVal type As Type, ByVal size As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal allowDbNull As Boolean)
        _name = name
        _ordinal = ordinal
        _type = type
        _size = size
        _precision = precision
        _scale = scale
        _allowDbNull = allowDbNull
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Ordinal() As Integer
        Get
            Return _ordinal
        End Get
    End Property

    ''' <summary>
    ''' Returns the System.Type object given to the constructor; the property shares its name with
    ''' its type, which Visual Basic allows.
    ''' </summary>
    Public ReadOnly Property Type() As Type
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property Size() As Integer
        Get
            Return _size
        End Get
    End Property

    Public ReadOnly Property Precision() As Integer
        Get
            Return _precision
        End Get
    End Property

    Public ReadOnly Property Scale() As Integer
        Get
            Return _scale
        End Get
    End Property

    ''' <summary>
    ''' Reports only the flag passed to the constructor; the class never derives nullability from
    ''' the column's type.
    ''' </summary>
    Public ReadOnly Property AllowDBNull() As Boolean
        Get
            Return _allowDbNull
        End Get
    End Property

#End Region

End Class
