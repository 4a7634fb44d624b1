' Declares a queryable of attributes for an optional contact id.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IContactAttributes
        Function GetAttributes(ByVal aContactId As Decimal?) As IQueryable(Of AttributeDTO)

    End Interface
End Namespace
