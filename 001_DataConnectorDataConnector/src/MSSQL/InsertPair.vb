' Holds one column name and the value to insert, normalizing the value so that DBNull and blank or
' whitespace-only strings both become Nothing.
Namespace MSSQL

Public Class InsertPair
    Private _propName As String
    Public ReadOnly Property PropName() As String
        Get
            Return _propName
        End Get
    End Property

    Private _newVal As Object
    Public ReadOnly Property NewVal() As Object
        Get
            Return _newVal
        End Get
    End Property

    Public Sub New(PropName As String, NewVal As Object)
        _propName = PropName
        _newVal = NewVal
        If IsDBNull(_newVal) Then _newVal = Nothing
        ' Strings are trimmed first, so "  x " is stored as "x".
        If TypeOf _newVal Is String Then
            _newVal = _newVal.trim()
            If _newVal = "" Then _newVal = Nothing
        End If
    End Sub
End Class
End Namespace
