''' <summary>
''' Callback for one completed response item, with first and last flags.
''' </summary>
Public Interface IUIObject
    Sub ResponseItemComplete(item As Object, isFirst As Boolean, isLast As Boolean)
End Interface
