Imports DataConnector.DataConnector.Batches

''' <summary>
''' Parameter linked to a batch property, which is named by PropertyName.
''' </summary>
Public Interface ISqlParamSBP

    Inherits ISqlParam

    Property [Property]() As BatchProperty
    ReadOnly Property PropertyName() As String

End Interface
