' User API: gets a user by id, changes a user's status, lists functional access rights and checks
' one right.
Imports RnD.Common
Namespace API.Procedures
  Public Interface IUserProcedures
    Function GetUser(ByVal aUserId As Decimal) As Model.IUser
    Sub ChangeStatus(ByVal aUser As Model.IUser, ByVal aStatusId As Decimal)
    Function GetFunctionalAccessRights() As List(Of Model.FunctionalAccessRight)
    ''' <summary>
    ''' Checks a right by application, feature and topic. It takes no user argument, so the user
    ''' being checked is not passed in this call.
    ''' </summary>
    Function UserHasFar(ByVal aApplication As FunctionalAccessRights.APPLIC, ByVal aFeature As FunctionalAccessRights.FEATURE, ByVal aTopic As FunctionalAccessRights.TOPIC) As Boolean
  End Interface
End Namespace
