''' <summary>
''' Carries a task's identifier and short description back to callers.
''' </summary>
Public Class TaskForTaskPreferenceDTO

    Public Property ID As Decimal
    Public Property ShortDescription As String

End Class
