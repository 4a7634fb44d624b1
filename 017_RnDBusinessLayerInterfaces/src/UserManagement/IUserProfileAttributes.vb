' Declares a queryable of attributes for a user profile identified by an optional id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IUserProfileAttributes
        Function GetAttributes(ByVal aUserProfileId As Decimal?, aUserProfileVersion As Decimal?) As IQueryable(Of AttributeDTO)
    End Interface
End Namespace
