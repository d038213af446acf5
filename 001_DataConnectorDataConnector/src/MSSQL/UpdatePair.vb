' Holds one column's old and new values, normalizing both the same way as an insert value, and
' flags whether they differ.
Namespace MSSQL
Public Class UpdatePair
    Private _propName As String
    Public ReadOnly Property PropName() As String
        Get
            Return _propName
        End Get
    End Property

    Private _oldVal As Object
    Public ReadOnly Property OldVal() As Object
        Get
            Return _oldVal
        End Get
    End Property

    Private _newVal As Object
    Public ReadOnly Property NewVal() As Object
        Get
            Return _newVal
        End Get
    End Property

    Private _isDiff As Boolean
    Public ReadOnly Property IsDiff() As Boolean
        Get
            Return _isDiff
        End Get
    End Property

    Public Sub New(PropName As String, OldVal As Object, NewVal As Object)
        _propName = PropName
        _oldVal = OldVal
        _newVal = NewVal
        If IsDBNull(_oldVal) Then _oldVal = Nothing
        If IsDBNull(_newVal) Then _newVal = Nothing

        If TypeOf _oldVal Is String Then
            _oldVal = _oldVal.trim()
            If _oldVal = "" Then _oldVal = Nothing
        End If
        If TypeOf _newVal Is String Then
            _newVal = _newVal.trim()
            If _newVal = "" Then _newVal = Nothing
        End If

        ' Because both sides are normalized first, DBNull, Nothing, "" and "  " all count as
        ' equal, and " a" equals "a".
        If _oldVal Is Nothing And _newVal Is Nothing Then Exit Sub

        ' Object.Equals compares by type as well as by value, so an Integer 1 against a Long 1
        ' sets IsDiff.
        If Object.Equals(_oldVal, _newVal) = False Then
            _isDiff = True
        End If
    End Sub
End Class
End Namespace
