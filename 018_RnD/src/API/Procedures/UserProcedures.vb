' Reads user data from the factory's User service and wraps the DTOs as API model objects that
' also receive API. Status changes go the other way: the User wrapper is unwrapped to its internal
' DTO and handed to the StatusModifier.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model

Namespace API.Procedures
    Friend Class UserProcedures
        Inherits Procedure
        Implements IUserProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' Only the user's header is loaded, through GetHeader, and then wrapped in a new User.
        ''' </summary>
        Function GetUser(aUserId As Decimal) As IUser Implements IUserProcedures.GetUser
            Dim lUserDto As UserFullDTO = BusinessObjectFactory.User.GetHeader(aUserId)
            Return New User(lUserDto, API)
        End Function

        ''' <summary>
        ''' CType to the concrete User throws InvalidCastException for any other IUser
        ''' implementation. The status is applied with all transitions to the wrapper's InternalDTO.
        ''' </summary>
        Sub ChangeStatus(aUser As IUser, aStatusId As Decimal) Implements IUserProcedures.ChangeStatus
            Dim lUser = CType(aUser, User)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lUser.InternalDTO)
        End Sub

        ''' <summary>
        ''' Each FAR DTO becomes a new FunctionalAccessRight that copies Application, Feature, Topic
        ''' and IsEnabled, so callers get model objects rather than the DTOs themselves.
        ''' </summary>
        Public Function GetFunctionalAccessRights() As List(Of Model.FunctionalAccessRight) Implements IUserProcedures.GetFunctionalAccessRights
            Dim lFars As List(Of UserFarDTO) = BusinessObjectFactory.User.FAR.GetAllFars()

            Return lFars.Select(Function(x) New Model.FunctionalAccessRight With {
                .Application = x.Application,
                .Feature = x.Feature,
                .Topic = x.Topic,
                .IsEnabled = x.IsEnabled
            }).ToList()
        End Function

        ''' <summary>
        ''' The application, feature and topic enums go unchanged to the FAR service, and its answer
        ''' is returned.
        ''' </summary>
        Function UserHasFar(aApplication As FunctionalAccessRights.APPLIC, aFeature As FunctionalAccessRights.FEATURE, aTopic As FunctionalAccessRights.TOPIC) As Boolean Implements IUserProcedures.UserHasFar
            Return BusinessObjectFactory.User.FAR.UserHasFar(aApplication, aFeature, aTopic)
        End Function
    End Class
End Namespace
