''' <summary>
''' Returns the active contexts as ContextForTaskPreferenceDTO items.
''' </summary>
Public Interface IContextProvider
    Function GetActiveContexts() As IEnumerable(Of ContextForTaskPreferenceDTO)
End Interface
