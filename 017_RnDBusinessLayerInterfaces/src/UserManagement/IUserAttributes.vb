' Declares a queryable of attributes for an optional user id.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IUserAttributes
        Function GetAttributes(ByVal aUserId As Decimal?) As IQueryable(Of AttributeDTO)

    End Interface
End Namespace
