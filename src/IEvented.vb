''' <summary>
''' Marks a collection of T that raises events when its items change.
''' </summary>
Public Interface IEvented(Of T)
End Interface
