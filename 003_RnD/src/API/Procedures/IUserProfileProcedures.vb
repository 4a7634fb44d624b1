' Returns the list of user profiles.
Namespace API.Procedures
  Public Interface IUserProfileProcedures
    Function GetUserProfiles() As List(Of Model.IUserProfile)
  End Interface
End Namespace
