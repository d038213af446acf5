''' <summary>
''' Účet z konfigurace pro výběr v oknech
''' </summary>
Public Interface IConfigAccount
    ReadOnly Property DataBoxId As String
    ReadOnly Property TestDS As Boolean
    ReadOnly Property VODZURL As String
    ReadOnly Property AutomatickyStahovatVODZ As Boolean
    ReadOnly Property OdesilatVODZ As Boolean
    ReadOnly Property LimitProObycejneZpravy As Long
End Interface
