' Adds a user id, user version and two strings to the inherited preference fields.
Namespace Model
Public Class UserTaskPreferenceDTO
    Inherits TaskPreferenceDTO

    Public Property User As Decimal
    Public Property UserVersion As Decimal
    Public Property InheritPreference As String
    Public Property Operation As String
End Class
End Namespace
