''' <summary>
''' Carries one context's ID and description, as filled by ContextProvider.GetActiveContexts.
''' </summary>
Public Class ContextForTaskPreferenceDTO
  Public Property ID As Decimal
  Public Property Description As String
End Class
