' Returns every user profile as an API wrapper object. The header DTOs from the UserProfile
' service are first gathered into a list and then converted by WrapperConverter.GetUserProfiles,
' which also receives API.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model

Namespace API.Procedures
    Friend Class UserProfileProcedures
        Inherits Procedure
        Implements IUserProfileProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetUserProfiles() As List(Of IUserProfile) Implements IUserProfileProcedures.GetUserProfiles
            Dim lList As List(Of UserProfileHeaderDTO) = BusinessObjectFactory.UserProfile.GetAllUserProfiles().ToList()
            Return RnD.Utilities.WrapperConverter.GetUserProfiles(lList, API).ToList()
        End Function
    End Class
End Namespace
